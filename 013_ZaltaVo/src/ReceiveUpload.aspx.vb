' Receives one uploaded file and replies with one plain-text line: <OK>: plus the stored file
' name, or <ERR>: plus a reason. A request must carry the expected AUTHUSER and AUTHPWD values and
' an email that ConfigDB maps to a local user. Every outcome, exceptions included, reaches
' ExitLabel, which writes the reply and ends the response.
Imports FlShared
Imports QuaroRel
Imports FlWeb

Imports System.Web
Partial Public Class ReceiveUpload
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim lErrorMsgUI As String
        Dim lOkMsgUI As String
        Dim lFileUIList As String
        Dim lEmailAddr As String
        Dim lConfigdb As FlShared.ConfigDB
        Dim lFile As HttpPostedFile
        Dim lFileName As String
        Dim lFileKey As String

        lErrorMsgUI = "<ERR>:"
        lOkMsgUI = "<OK>:"
        lFileUIList = ""
        lEmailAddr = ""

        Try
            If (Request("AUTHUSER") = "admin" And Request("AUTHPWD") = "<UPLOAD_PASSWORD>") = False Then
                lFileUIList = lErrorMsgUI & "Invalid Auth"
                GoTo ExitLabel
            End If
            lEmailAddr = Request("email")
            If lEmailAddr <> "" Then
                lConfigdb = New FlShared.ConfigDB
                If lConfigdb.GetLocalUserFromEmail(lEmailAddr) IsNot Nothing Then
                    lFileName = ""
                    If Request.Files.Count > 0 Then
                        ' Only the first posted file is saved; any further files are ignored.
                        lFileKey = Request.Files.AllKeys(0)
                        lFile = Request.Files(lFileKey)
                        lFileName = lFile.FileName
                        ' The stored name joins a unique timestamp, the email and the upload's
                        ' base name with tildes, then is passed to ChangeExt with tif.
                        lFileName = UtilProc.ChangeExt(QuaroRel.UtilCommon.GenUniqueTimeStamp & "~" & lEmailAddr & "~" & System.IO.Path.GetFileName(lFile.FileName), "tif")
                        ' Rejects names that GetFileName would shorten, such as an email
                        ' containing a slash, so the saved file stays inside the upload folder.
                        If System.IO.Path.GetFileName(lFileName) <> lFileName Then
                            lFileUIList = lErrorMsgUI & "Invalid file name"
                            GoTo ExitLabel
                        End If
                        lFile.SaveAs(UtilElleVia.GetFileUploadPath() & lFileName)
                        lFileUIList = lOkMsgUI & lFileName
                    Else
                        lFileUIList = lErrorMsgUI & "File not found"
                    End If
                Else
                    lFileUIList = lErrorMsgUI & "Invalid user"
                End If
            Else
                lFileUIList = lErrorMsgUI & "Email not available"
            End If
        Catch lEx As Exception
            lFileUIList = lErrorMsgUI & UtilCommon.GetExMessage(lEx)
        End Try

ExitLabel:
        Response.Write(lFileUIList)
        Response.End()

    End Sub

End Class
