Imports System.DateTime
Imports System.ServiceProcess

Imports ZaltaVo
Imports LogLib


Public Class WinService
	Inherits System.ServiceProcess.ServiceBase

#Region " Component Designer generated code "

	Public Sub New()
		MyBase.New()

		'This call is required by the Component Designer.
		InitializeComponent()

		' Initial the System Config Parameter
		FluidMgr.mMode = "Service"
		ConfigMgr.mMode = "Service"

	End Sub

	'UserService overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		' Timer is disposed outside the disposing check, so it stops whether disposal is explicit
		' or comes from finalization.
		Timer.Dispose()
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

		' More than one user Service may run within the same process. To add
		' another service to this process, change the following line to
		' create a second service object.
		ServicesToRun = New System.ServiceProcess.ServiceBase() {New WinService}

		' Run blocks until every service in the array has stopped, so nothing placed after it runs
		' while the service is active.
		System.ServiceProcess.ServiceBase.Run(ServicesToRun)
	End Sub

	'Required by the Component Designer
	Private components As System.ComponentModel.IContainer

	' NOTE: The following procedure is required by the Component Designer
	' It can be modified using the Component Designer.
	Friend WithEvents Timer As System.Timers.Timer
	Friend WithEvents EventLog1 As System.Diagnostics.EventLog
	'Do not delete or move it.
	Private Sub InitializeComponent()
		Me.Timer = New System.Timers.Timer
		Me.EventLog1 = New System.Diagnostics.EventLog
		CType(Me.Timer, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.EventLog1, System.ComponentModel.ISupportInitialize).BeginInit()
		'
		'Timer
		'
		Me.Timer.Enabled = True
		Me.Timer.Interval = 1000
		'
		'EventLog1
		'
		Me.EventLog1.Log = "Application"
		CType(Me.Timer, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.EventLog1, System.ComponentModel.ISupportInitialize).EndInit()

	End Sub

#End Region

#Region "General Declaration"

	Private dt As DataTable
	Private dr As DataRow
#End Region

#Region "Private SubRoutine"
	
	Private Sub ProcessTransmission()

		'Send Pending Message
		UtilServiceMessage.DebugLog("WinService:ProcessTransmission:Starting CheckSend")

	End Sub

	Private Sub CheckHtmlSend()
	End Sub
    Private Sub PurgeTransDB()
        UtilServiceMessage.DebugLog("WinService:PurgeTransDB:Start Purging TransDB")
        ' Goes through the LogMgr held by ConfigMgr.MyConfig; if the purge throws, the "Done" line
        ' is never logged, so a missing entry marks a failed purge.
        FluidService.ConfigMgr.MyConfig.LogMgr.PurgeTransDB()
        UtilServiceMessage.DebugLog("WinService:PurgeTransDB:Done Purging TransDB")
    End Sub
	Private Sub CheckBalance()
        UtilServiceMessage.DebugLog("WinService:CheckBalance:Starting Check User Balance")
 

	End Sub


	Private Sub CheckTransHst()
		UtilServiceMessage.DebugLog("WinService:CheckTransHst:Start checking users' TransHistory")

	End Sub


	Private Sub UpdateTransCount()
		UtilServiceMessage.DebugLog("WinService:UpdateTransCount:Start UpdateTransCount")


	End Sub

#End Region

#Region "Timer Control"

	Private Sub ControlTimer()
		Dim aSysConfig As ZaltaVo.SysConfig
		Dim aCurrDT As DateTime = Now
	
	End Sub

#End Region

#Region "Transaction History & Balance History"

	'Create Transaction History and Balance History 
	'Check every month
	Private Sub CreateTransHst(ByVal aSysConfig As ZaltaVo.SysConfig)
		UtilServiceMessage.DebugLog("WinService:CreateTransHst:Create Transaction and Balance History")


	End Sub

#End Region

#Region "Timer Event"

	Private Sub Timer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles Timer.Elapsed

	End Sub
#End Region

#Region "Service Events"

	Protected Overrides Sub OnStart(ByVal args() As String)

	End Sub

	Protected Overrides Sub OnStop()

	End Sub



#End Region

End Class
