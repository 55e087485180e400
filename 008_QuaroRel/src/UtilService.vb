''' <summary>
''' Windows service control through WMI (Win32_Service): start, stop, logon account. The
''' methods return WMI's result code as text, "0" when it worked (see ReturnValue).
''' </summary>
Public Module UtilService

    Public Function GetSvcMO(ByVal inName As String) As System.Management.ManagementObject
        Dim aMO As New System.Management.ManagementObject("Win32_Service.Name='" & inName.Replace("\", "\\").Replace("'", "\'") & "'")
        aMO.Get()
        Return aMO
    End Function

    Public Function StartSvcWMI(ByVal inName As String) As String
        Return Convert.ToString(GetSvcMO(inName).InvokeMethod("StartService", Nothing))
    End Function

    Public Function StopSvcWMI(ByVal inName As String) As String
        Return Convert.ToString(GetSvcMO(inName).InvokeMethod("StopService", Nothing))
    End Function

    ''' <summary>Sets the account (StartName) the service logs on as, and its password.</summary>
    Public Function ChangeLogon(ByVal inName As String, ByVal inAccount As String, ByVal inPassword As String) As String
        Return Convert.ToString(GetSvcMO(inName).InvokeMethod("Change", New Object() {Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, inAccount, inPassword}))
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
