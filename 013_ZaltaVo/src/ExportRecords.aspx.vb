' On load, the page checks the current user, then reads the "src" and "srcid" request values. For
' src "contacts", it builds a CSV of contacts from the database and streams it back as a
' downloadable file. When srcid is given, the matching contact group's name becomes the file name;
' otherwise the name is "allcontacts". Any other src value writes nothing.
Imports System.Web
Imports System.Web.HttpContext
Imports System.Web.HttpServerUtility
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports FlShared.ConfigDB
Imports QuaroRel.UtilCommon
Imports FlWeb.UtilDevex
Imports System.IO
Imports System.Text
Imports LumenWorks.Framework.IO

Public Class ExportRecords
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim src, _srcid As String
        Dim db As FlShared.ConfigDB
        Dim _csvData, basefilename As String
        Dim ds As DataTable, row As DataRow
        Dim _memStream As MemoryStream
        Dim _encoding As UTF8Encoding
        Dim _bytes() As Byte

        Try
            ' Called before any request value or database data is read.
            LoginMgr.CheckCurUser(Session, Response, IsCallback)
            src = FixNull(Request("src"))
            _srcid = FixNull(Request("srcid"))

            db = New FlShared.ConfigDB()
            _csvData = ""
            basefilename = ""
            Select Case src
                Case "contacts"
                    ' If srcid matches no contact group row, basefilename stays "" and the file is
                    ' named just ".csv".
                    If _srcid <> "" Then
                        'get group name
                        ds = db.GetKeyDT("fl_contactgroup", "oid", _srcid)
                        If ds.Rows.Count > 0 Then
                            basefilename = FixNull(ds.Rows(0)("groupname"))
                            If basefilename = "" Then
                                basefilename = "group"
                            Else
                                basefilename = ValidFileName(basefilename)
                            End If
                        End If
                    Else
                        basefilename = "allcontacts"
                    End If

                    'get contacts
                    ds = db.GetContactsByGroup(_srcid, "")
                    ' The header's column order must match the order of the field appends in the
                    ' loop below.
                    _csvData = "First Name,Last Name,Company,Department,Tel no.,Fax no.,Mobile no.,Comments" & vbCrLf
                    For Each row In ds.Rows
                        ' Each field goes through FixNull and InvComma before being joined with
                        ' commas. The last field ends the row with vbCrLf instead of a comma.
                        _csvData &= InvComma(FixNull(row("firstname"))) & ","
                        _csvData &= InvComma(FixNull(row("lastname"))) & ","
                        _csvData &= InvComma(FixNull(row("company"))) & ","
                        _csvData &= InvComma(FixNull(row("department"))) & ","
                        _csvData &= InvComma(FixNull(row("telno"))) & ","
                        _csvData &= InvComma(FixNull(row("faxno"))) & ","
                        _csvData &= InvComma(FixNull(row("mobileno"))) & ","
                        _csvData &= InvComma(FixNull(row("comments"))) & vbCrLf
                    Next

                    _memStream = New MemoryStream
                    _encoding = New UTF8Encoding
                    ' GetBytes encodes the whole CSV string as UTF-8 without a byte order mark.
                    _bytes = _encoding.GetBytes(_csvData)
                    _memStream.Write(_bytes, 0, _bytes.Length)
                    _memStream.Close()

                    StreamFile(_memStream, basefilename & ".csv", Me.Response)

            End Select

        Catch ex As Exception
            ' Any exception, including one from CheckCurUser or StreamFile, is written into the
            ' response body as text.
            Response.Write(GetExMessage(ex))
        End Try
    End Sub


End Class
