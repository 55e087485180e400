' Loads and saves the server's receive options, kept in the first row of the fl_fmserver table,
' for an admin user. Display fills the controls on the first, non-callback load and stores the
' row's oid in the OID field. SaveRecord later reads the row back by that oid, writes the control
' values into it and updates the database. SaveRecord runs from a StatusPanel callback. Every
' error is caught and shown in the Status control.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports DevExpress.Web.ASPxEditors
Imports DevExpress.Web.ASPxGridView

Imports QuaroRel
Imports FlShared
Imports FlWeb

Partial Public Class FMReceiveOptions
    Inherits System.Web.UI.Page

    Private aConfigDB As New FlShared.ConfigDB()
    Private aDT As DataTable
    Private aRow As DataRow
    ''' <summary>
    ''' This table is read by Display and written by SaveRecord.
    ''' </summary>
    Private aTable As String = "fl_fmserver"
    Private aSysConfigTable As String = "fl_sys_config"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' The admin check runs on every request, including callbacks, before any data is
            ' touched.
            LoginMgr.CheckAdminCurUser(Session, Response, Me.IsCallback)
            ' Filling the controls only on the first load keeps postbacks and callbacks from
            ' overwriting the user's edits.
            If Not IsPostBack And Not IsCallback Then
                Call Display()
            End If
        Catch ex As Exception
            UtilDevex.ShowEx(Status, ex, Resources.MainResource.ErrorColon)
        End Try
    End Sub

    Public Sub Display()
        Try
            ' OID stays "-1" when the table has no row, so a later save looks up that oid.
            OID.Value = "-1"
            aRow = aConfigDB.GetFirstRow(aTable)
            If Not aRow Is Nothing Then
                OID.Value = CType(aRow.Item("oid"), String)
                ' A null or empty value selects the first item; otherwise the stored number is
                ' used as the list index.
                If UtilCommon.FixNull(aRow.Item("noticereceived")) = "" Then
                    NoticeReceived.SelectedIndex = 0
                Else
                    NoticeReceived.SelectedIndex = CType(aRow.Item("noticereceived"), Integer)
                End If
                If UtilCommon.FixNull(aRow.Item("rcvokfiletype")) = "" Then
                    RcvOkFileType.SelectedIndex = 0
                Else
                    ' Unlike NoticeReceived, the file type is selected by its stored value, not by
                    ' index.
                    RcvOkFileType.Value = aRow.Item("rcvokfiletype")
                End If
                RcvOkFileName.Text = UtilCommon.FixNull(aRow.Item("rcvokfilename"))
                RcvOkDel.Checked = CType(aRow.Item("rcvokdel"), Boolean)
                Dim aDelInfo As String = UtilCommon.FixNull(aRow.Item("rcvokdelinfo"))
                If aDelInfo <> "" Then
                    ' For example, "2_5_30" fills day 2, hour 5 and minute 30; any other number of
                    ' parts leaves the three fields unchanged.
                    Dim aDelInfoArr() As String = Split(aDelInfo, "_")
                    If aDelInfoArr.Length = 3 Then
                        RcvOkDelDay.Text = aDelInfoArr(0)
                        RcvOkDelHour.Text = aDelInfoArr(1)
                        RcvOkDelMin.Text = aDelInfoArr(2)
                    End If
                End If
            Else
                NoticeReceived.SelectedIndex = 0
                RcvOkFileType.SelectedIndex = 0
            End If
        Catch ex As Exception
             UtilDevex.ShowEx(Status, ex, Resources.MainResource.ErrorColon)
        End Try
    End Sub

    Public Sub SaveRecord()
        Try
            aDT = aConfigDB.GetDTByOID(aTable, OID.Value)
            If aDT.Rows.Count > 0 Then
                aRow = aDT.Rows(0)
                aRow.BeginEdit()
                aRow("noticereceived") = NoticeReceived.Value
                aRow("rcvokfiletype") = RcvOkFileType.Value
                aRow("rcvokfilename") = Trim(RcvOkFileName.Text)
                aRow("rcvokdel") = RcvOkDel.Checked
                Dim aDelInfo As String = ""
                ' Each blank part becomes 0, so day "3", a blank hour and minute "15" give
                ' "3_0_15". Non-numeric text makes Integer.Parse throw, and the catch below shows
                ' that error.
                If Trim(RcvOkDelDay.Text) = "" Then
                    aDelInfo &= "0"
                Else
                    Dim aTemp As Integer = Integer.Parse(Trim(RcvOkDelDay.Text))
                    aDelInfo &= aTemp.ToString()
                End If
                aDelInfo &= "_"
                If Trim(RcvOkDelHour.Text) = "" Then
                    aDelInfo &= "0"
                Else
                    Dim aTemp As Integer = Integer.Parse(Trim(RcvOkDelHour.Text))
                    aDelInfo &= aTemp.ToString()
                End If
                aDelInfo &= "_"
                If Trim(RcvOkDelMin.Text) = "" Then
                    aDelInfo &= "0"
                Else
                    aDelInfo &= Integer.Parse(Trim(RcvOkDelMin.Text))
                End If
                aRow("rcvokdelinfo") = aDelInfo
                aRow.EndEdit()

                ' The edited row is written back only after every field is set.
                aConfigDB.UpdateDT(aDT)
                Status.Text = Resources.MainResource.DataSaved
            Else
                Status.Text = Resources.MainResource.NoDataReturned
            End If
        Catch ex As Exception
            UtilDevex.ShowEx(Status, ex, Resources.MainResource.ErrorColon)
        End Try
    End Sub

    Protected Sub StatusPanel_Callback(ByVal source As Object, ByVal e As DevExpress.Web.ASPxClasses.CallbackEventArgsBase) Handles StatusPanel.Callback
        ' The "clear" parameter only empties the status text; any other parameter saves the
        ' record.
        If (e.Parameter = "clear") Then
            UtilDevex.ClearText(Status)
        Else
            SaveRecord()
        End If
    End Sub

End Class
