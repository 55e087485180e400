' Windows service that runs message sending, receiving, mail polling and backups on timers.
' OnStart points the config database at its connection string and loads license info. Only if the
' license allows it and both the config and log databases answer does it build the maintenance and
' POP managers, start three timers and connect the startup modems. The message timer runs
' ProcessMsgThread and then MaintMessage, and another timer polls the POP server. A once-a-minute
' timer checks whether a backup is due, and it stops and recreates the other two timers around it.
' The HasStarted flag is shared between the message timer and the backup timer.
Imports System.ServiceProcess
Imports System.Threading
Imports ZaltaVo
Public Class FluidService
    Inherits System.ServiceProcess.ServiceBase

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    'UserService overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' The main entry point for the process
    <MTAThread()> _
    Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' More than one NT Service may run within the same process. To add
        ' another service to this process, change the following line to
        ' create a second service object. For example,
        '
        '   ServicesToRun = New System.ServiceProcess.ServiceBase () {New Service1, New MySecondUserService}
        '
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New FluidService}

        ' Run blocks and hands control to the service control manager, which then calls OnStart
        ' and OnStop.
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    'Required by the Service Component Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' System.Threading.Timer callbacks run on thread-pool threads, so the callbacks below can run
    ''' at the same time as each other.
    ''' </summary>
    Private oTimer As System.Threading.Timer
    Private oTimer2 As System.Threading.Timer
    Private oTimer3 As System.Threading.Timer
    Private oTimer4 As System.Threading.Timer
    Private aLicenseInfoMgr As New LicenseInfoMgr
    Private aLicenseInfo As New Hashtable
    Private aMaintenanceMgr As MaintenanceMgr
    Private aPOPMgr As POPMgr

    ''' <summary>
    ''' True while a message tick is working; the message timer skips its tick and the backup timer
    ''' holds off while it is set.
    ''' </summary>
    Private HasStarted As Boolean = False
    Private aCmdCollection As Collection

    Private aModemMgr As New ModemMgr
    Private aMailMgr As New MailServerInfoMgr

    Private aBackUpFile As Boolean = False

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.  Do not modify it
    ' using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.CanPauseAndContinue = True
        Me.ServiceName = "FluidService"
    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)
        aFluidConfigDB.SetConnStr(UtilConstants.ConfigDBConnStr)
        aLicenseInfo = aLicenseInfoMgr.GetLicenseInfo()
        objSMS.License.Company = "Example Licensee Co"
        objSMS.License.LicenseType = "LITE-DISTRIBUTION"
        objSMS.License.Key = "YOUR-LICENSE-KEY"

        ' Work starts only when the license allows it and both databases answer. Otherwise the
        ' reasons are logged and no timers are created, so the service keeps running but stays
        ' idle.
        If aLicenseInfo("canproceed") And aFluidConfigDB.TestConnection() And aLogDB.aDB.TestConnection() Then

            aMaintenanceMgr = New MaintenanceMgr
            aPOPMgr = New POPMgr

            UtilServiceMessage.SetDebugMode(aMaintenanceMgr.aSysConfig.Debug)
            UtilServiceMessage.DebugLog("aMaintenanceMgr.aSysConfig:Debug" & aMaintenanceMgr.aSysConfig.Debug & " | ProcMsgTiming" & aMaintenanceMgr.aSysConfig.ProcMsgTiming & " | MaintTiming:" & aMaintenanceMgr.aSysConfig.MaintTiming & " | Pop3Timing:" & aMaintenanceMgr.aSysConfig.Pop3Timing)

            ' The first calls come after 50 ms and 100 ms, and then repeat at the configured
            ' ProcMsgTiming and Pop3Timing periods in milliseconds. The backup check repeats every
            ' 60000 ms, which is once a minute.
            oTimer = New System.Threading.Timer(AddressOf OnTimedEvent, Nothing, 50, aMaintenanceMgr.aSysConfig.ProcMsgTiming)
            oTimer3 = New System.Threading.Timer(AddressOf OnTimedEvent3, Nothing, 100, aMaintenanceMgr.aSysConfig.Pop3Timing)
            oTimer4 = New System.Threading.Timer(AddressOf OnTimedEvent4, Nothing, 100, 60000)

            HasStarted = False
            aValidation = New Validation
            StartConnectThread()

        Else

            UtilServiceMessage.DebugLog("CanProceed:" & aLicenseInfo("canproceed") & " LValidKey:" & aLicenseInfo("validlic") & " LExpiredKey:" & aLicenseInfo("expirelic") & " aFluidConfigDB:" & aFluidConfigDB.TestConnection() & " aLogDB.aDB:" & aLogDB.aDB.TestConnection())

        End If
    End Sub

    Protected Overrides Sub OnStop()
        ' Stopping clears modem and mail status and error messages before disposing the timers.
        ' The Nothing checks cover a start that failed the license or connection test and so
        ' created no timers.
        aModemMgr.ClearAllModemStatus()
        aMailMgr.ClearAllStatus()
        UtilServiceMessage.DeleteErrorMessages()
        If Not oTimer Is Nothing Then oTimer.Dispose()
        If Not oTimer2 Is Nothing Then oTimer2.Dispose()
        If Not oTimer3 Is Nothing Then oTimer3.Dispose()
        If Not oTimer4 Is Nothing Then oTimer4.Dispose()
        aMaintenanceMgr = Nothing
        aPOPMgr = Nothing
        aValidation = Nothing
        aFluidConfigDB = Nothing
    End Sub

    Private Sub OnTimedEvent(ByVal state As Object)
        ' The connection tests run on every tick, so a database outage only skips that tick.
        ' HasStarted stays set while messages and maintenance are processed.
        If HasStarted = False And aLicenseInfo("canproceed") And aFluidConfigDB.TestConnection() And aLogDB.aDB.TestConnection() Then
            HasStarted = True
            ProcessMsgThread()
            aMaintenanceMgr.MaintMessage()
            HasStarted = False
        Else 'abortmission
        End If
    End Sub

    Private Sub OnTimedEvent3(ByVal state As Object)
        ' POP polling tests the maintenance log database instead of the message log database.
        If aLicenseInfo("canproceed") And aFluidConfigDB.TestConnection() And aMaintLogDB.aDB.TestConnection() Then

            aPOPMgr.ConnectPOPSvr(aMaintenanceMgr.aSysConfig)
        End If
    End Sub

    Private Sub OnTimedEvent4(ByVal state As Object)
        If aLicenseInfo("canproceed") Then
            ' A backup needs LogMgr to report one due, no SMS pending and no message tick in
            ' progress.
            If aMaintenanceMgr.IsDueForBackUp() And HasStarted = False Then
                ' The message and POP timers are disposed so that no new ticks reach the database
                ' while BackUpFile runs. They are then recreated with the same due times and
                ' periods.
                oTimer.Dispose()
                oTimer3.Dispose()
                UtilServiceMessage.DebugMaintLog("Disposed of All Timers and backuping file")
                UtilServiceMessage.DebugMaintLog(aMaintenanceMgr.BackUpFile())
                oTimer = New System.Threading.Timer(AddressOf OnTimedEvent, Nothing, 50, aMaintenanceMgr.aSysConfig.ProcMsgTiming)
                oTimer3 = New System.Threading.Timer(AddressOf OnTimedEvent3, Nothing, 100, aMaintenanceMgr.aSysConfig.Pop3Timing)
                UtilServiceMessage.DebugMaintLog("Restarted All Timers")
            End If

        End If
    End Sub


End Class
