''' <summary>
''' Path and folder permission helpers for the installer.
''' </summary>
Public Module UtilDir
    Public Function GetInstalledPath() As String
        Dim executingAssembly As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()
        ' When run as an installer custom action, this is the folder the installer DLL was loaded
        ' from.
        Dim path As String = IO.Path.GetDirectoryName(executingAssembly.Location)
        Return path
    End Function

    Public Function GetProgramFilesPath() As String
        'In 64 bit system, the value is  "C:\Program Files (x86)"
        Dim rtn As String = System.Environment.GetEnvironmentVariable("ProgramFiles(x86)")
        ' ProgramFiles(x86) is only defined on 64-bit Windows. When it is absent the call returns
        ' Nothing, and Nothing = "" is True in VB, so the fallback runs.
        If rtn = "" Then
            rtn = System.Environment.GetEnvironmentVariable("ProgramFiles")
        End If
        ' If neither variable is set this returns Nothing, and Path.Combine in the caller then
        ' throws.
        Return rtn
    End Function

    ''' <summary>
    ''' Adds an allow or deny rule that is inherited by subfolders and files. Existing rules are
    ''' kept, and the change is written back to the folder only by SetAccessControl.
    ''' </summary>
    Public Sub AddDirectorySecurity(ByVal inFolderName As String, ByVal inAccount As String, _
        ByVal inRights As System.Security.AccessControl.FileSystemRights, _
        ByVal inControlType As System.Security.AccessControl.AccessControlType)

        ' Create a new DirectoryInfo object.
        Dim dInfo As New IO.DirectoryInfo(inFolderName)

        ' Get a DirectorySecurity object that represents the 
        ' current security settings.
        Dim dSecurity As System.Security.AccessControl.DirectorySecurity = dInfo.GetAccessControl()

        ' Add the FileSystemAccessRule to the security settings. 
        dSecurity.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule(inAccount,
                                                                                 inRights,
                                                                                 System.Security.AccessControl.InheritanceFlags.ContainerInherit Or System.Security.AccessControl.InheritanceFlags.ObjectInherit,
                                                                                 System.Security.AccessControl.PropagationFlags.None,
                                                                                 inControlType))

        ' Set the new access settings.
        dInfo.SetAccessControl(dSecurity)

    End Sub
    ''' <summary>
    ''' Removes the account's matching rule from the folder's access list. Other entries are left as
    ''' they are, and nothing changes unless SetAccessControl succeeds.
    ''' </summary>
    Public Sub RemoveDirectorySecurity(ByVal inFolderName As String, ByVal inAccount As String, _
        ByVal inRights As System.Security.AccessControl.FileSystemRights, ByVal inControlType As System.Security.AccessControl.AccessControlType)

        ' Create a new DirectoryInfo object.
        Dim dInfo As New IO.DirectoryInfo(inFolderName)

        ' Get a DirectorySecurity object that represents the 
        ' current security settings.
        Dim dSecurity As System.Security.AccessControl.DirectorySecurity = dInfo.GetAccessControl()

        ' Remove the FileSystemAccessRule from the security settings. 
        dSecurity.RemoveAccessRule( _
New System.Security.AccessControl.FileSystemAccessRule( _
inAccount, _
inRights, _
System.Security.AccessControl.InheritanceFlags.ContainerInherit Or System.Security.AccessControl.InheritanceFlags.ObjectInherit, _
System.Security.AccessControl.PropagationFlags.None, _
inControlType))

        ' Set the new access settings.
        dInfo.SetAccessControl(dSecurity)

    End Sub
End Module
