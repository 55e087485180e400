' Switches the current thread to a given Windows account and back again. ImpersonateValidUser logs
' the account on, duplicates its token at impersonation level and starts impersonating with it,
' keeping the resulting context per thread. UndoImpersonation ends that context, so the two must
' be called in that order and on the same thread.
Imports System
Imports System.Runtime.InteropServices
Imports System.Security.Principal

Public Class UtilImpersonate
    'This class is mainly to run IIS5 - this version of IIS doesn't allow access to remote network URL 
    '(e.g. http://remoteserver/aaa) and run the process such as FTP and SMTP with an account which doesn't
    'have admin right.

    'In the Web config, you must add the following:
    '<identity impersonate="true" userName="USER_NAME" password="PASSWORD" />

    Declare Function LogonUserA Lib "advapi32.dll" ( _
    ByVal lpszUsername As String, _
    ByVal lpszDomain As String, _
    ByVal lpszPassword As String, _
    ByVal dwLogonType As Integer, _
    ByVal dwLogonProvider As Integer, _
    ByRef phToken As IntPtr) As Integer

    ''' <summary>
    ''' These Win32 calls return zero on failure, which is why their results are tested against zero
    ''' or converted to Boolean below.
    ''' </summary>
    Declare Auto Function DuplicateToken Lib "advapi32.dll" ( _
    ByVal ExistingTokenHandle As IntPtr, _
    ByVal ImpersonationLevel As Integer, _
    ByRef DuplicateTokenHandle As IntPtr) As Integer

    Declare Auto Function RevertToSelf Lib "advapi32.dll" () As Long
    Declare Auto Function CloseHandle Lib "kernel32.dll" (ByVal handle As IntPtr) As Long

    Private Const LOGON32_PROVIDER_DEFAULT As Integer = 0

    ''' <summary>
    ''' LOGON32_LOGON_INTERACTIVE is the only logon type used; the other logon-type constants are
    ''' declared alongside it but not passed anywhere.
    ''' </summary>
    Private Const LOGON32_LOGON_INTERACTIVE As Integer = 2
    Private Const LOGON32_LOGON_NETWORK As Integer = 3
    Private Const LOGON32_LOGON_BATCH As Integer = 4
    Private Const LOGON32_LOGON_SERVICE As Integer = 5
    Private Const LOGON32_LOGON_UNLOCK As Integer = 7
    Private Const LOGON32_LOGON_NETWORK_CLEARTEXT As Integer = 8
    Private Const LOGON32_LOGON_NEW_CREDENTIALS As Integer = 9

    ''' <summary>
    ''' ThreadStatic gives each thread its own context, so a context started on one thread cannot be
    ''' seen by UndoImpersonation running on another.
    ''' </summary>
    <ThreadStatic()> Private Shared ImpersonationContext As WindowsImpersonationContext

    ''' <summary>
    ''' Returns True only when every step succeeds; a failing step leaves the result False without
    ''' raising an error.
    ''' </summary>
    Shared Function ImpersonateValidUser(ByVal strUserName As String, ByVal strDomain As String, ByVal strPassword As String) As Boolean
        Dim tokenHandle As IntPtr = IntPtr.Zero
        Dim dupeTokenHandle As IntPtr = IntPtr.Zero

        Dim challengeIdent As WindowsIdentity

        ImpersonateValidUser = False

        ' Any impersonation already active on the thread is dropped first, so the logon runs under
        ' the process identity.
        If RevertToSelf() Then
            If LogonUserA(strUserName, strDomain, strPassword, _
                    LOGON32_LOGON_INTERACTIVE, LOGON32_PROVIDER_DEFAULT, tokenHandle) Then
                ' Level 2 is SecurityImpersonation in the Win32 SECURITY_IMPERSONATION_LEVEL
                ' enumeration.
                If 0 <> DuplicateToken(tokenHandle, 2, dupeTokenHandle) Then
                    challengeIdent = New WindowsIdentity(dupeTokenHandle)
                    ImpersonationContext = challengeIdent.Impersonate()
                    If Not ImpersonationContext Is Nothing Then
                        ImpersonateValidUser = True
                    End If
                End If
            End If
        End If

        ' Both raw handles are closed on every path, success or failure, once the identity has
        ' been built or a step has failed.
        If Not dupeTokenHandle.Equals(IntPtr.Zero) Then
            CloseHandle(dupeTokenHandle)
        End If

        If Not tokenHandle.Equals(IntPtr.Zero) Then
            CloseHandle(tokenHandle)
        End If
    End Function

    ''' <summary>
    ''' Ends the impersonation stored for the calling thread by the last successful
    ''' ImpersonateValidUser on that thread.
    ''' </summary>
    Shared Sub UndoImpersonation()
        ImpersonationContext.Undo()
    End Sub

End Class
