''' <summary>
''' Windows service control through WMI (Win32_Service): start, stop, logon account. The
''' methods return WMI's result code as text, "0" when it worked (see ReturnValue).
''' </summary>
Public Module UtilService

    ''' <summary>The service's WMI object; without WMI (Mono on Linux), the service manager stand-in's
    ''' view of it (Name, StartName).</summary>
    Public Function GetSvcMO(ByVal inName As String) As Object
        Try
            Dim aMO As New System.Management.ManagementObject("Win32_Service.Name='" & inName.Replace("\", "\\").Replace("'", "\'") & "'")
            aMO.Get()
            Return aMO
        Catch ex As NotImplementedException
            Return New Hashtable From {{"Name", inName}, {"StartName", New System.ServiceProcess.ServiceController(inName).StartName}}
        End Try
    End Function

    Public Function StartSvcWMI(ByVal inName As String) As String
        Dim aMO As Object = GetSvcMO(inName)
        If TypeOf aMO Is Hashtable Then Return ControlSvc(inName, True)
        Return Convert.ToString(aMO.InvokeMethod("StartService", Nothing))
    End Function

    Public Function StopSvcWMI(ByVal inName As String) As String
        Dim aMO As Object = GetSvcMO(inName)
        If TypeOf aMO Is Hashtable Then Return ControlSvc(inName, False)
        Return Convert.ToString(aMO.InvokeMethod("StopService", Nothing))
    End Function

    ''' <summary>Sets the account (StartName) the service logs on as, and its password.</summary>
    Public Function ChangeLogon(ByVal inName As String, ByVal inAccount As String, ByVal inPassword As String) As String
        Dim aMO As Object = GetSvcMO(inName)
        If TypeOf aMO Is Hashtable Then
            ' The stand-in runs every service as the site's own user: it keeps the account, not the password.
            Dim aSvc As New System.ServiceProcess.ServiceController(inName)
            aSvc.StartName = If(inAccount = ".\LocalSystem", "LocalSystem", inAccount)
            Return CStr(ReturnValue.Success)
        End If
        Return Convert.ToString(aMO.InvokeMethod("Change", New Object() {Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, inAccount, inPassword}))
    End Function

    ''' <summary>Starts or stops the service through the service manager stand-in, with Win32_Service's result codes.</summary>
    Private Function ControlSvc(ByVal inName As String, ByVal inStart As Boolean) As String
        Using aSvc As New System.ServiceProcess.ServiceController(inName)
            If inStart = (aSvc.Status = System.ServiceProcess.ServiceControllerStatus.Running) Then
                Return CStr(If(inStart, ReturnValue.ServiceAlreadyRunning, ReturnValue.ServiceNotActive))
            End If
            If inStart Then aSvc.Start() Else aSvc.Stop()
            Return CStr(ReturnValue.Success)
        End Using
    End Function

End Module

''' <summary>The result codes of the Win32_Service methods.</summary>
Public Enum ReturnValue
    Success
    NotSupported
    AccessDenied
    DependentServicesRunning
    InvalidServiceControl
    ServiceCannotAcceptControl
    ServiceNotActive
    ServiceRequestTimeout
    UnknownFailure
    PathNotFound
    ServiceAlreadyRunning
    ServiceDatabaseLocked
    ServiceDependencyDeleted
    ServiceDependencyFailure
    ServiceDisabled
    ServiceLogonFailed
    ServiceMarkedForDeletion
    ServiceNoThread
    StatusCircularDependency
    StatusDuplicateName
    StatusInvalidName
    StatusInvalidParameter
    StatusInvalidServiceAccount
    StatusServiceExists
    ServiceAlreadyPaused
End Enum
