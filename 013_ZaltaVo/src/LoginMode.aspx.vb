' Lets an administrator view and edit the LDAP login mode: a flag in the settings table, plus the
' domain name, user id and password in the LDAP server table. On the first request the page copies
' the first row of each table into the controls and keeps each row's oid in a hidden field. A save
' callback later reloads those rows by the stored oids and writes the control values back. The
' user id and password are written only when the password flag field is "1", which the password
' callback toggles.
#Region "Imports statements"
Imports System.Data
Imports QuaroRel.UtilCommon
Imports FlShared.ConfigDB
Imports ObleTo.TableInfo
Imports ObleTo.FormInfo
Imports ObleTo.FormEnbase
Imports FlWeb.UtilDevex
Imports ObleTo.UtilEnbase
Imports System.Web.UI
#End Region

Partial Public Class LoginMode
    Inherits System.Web.UI.Page

#Region "Member variables"
    ''' <summary>
    ''' Table names for the two rows this page edits; aDT and aRow are reused for both tables in
    ''' turn.
    ''' </summary>
    Private aConfigDB As New FlShared.ConfigDB
    Private aDT As DataTable
    Private aRow As DataRow
    Private aTable As String = "fl_setting"
    Private aLDAPTable As String = "fl_ldapserver"
#End Region

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Runs on every request, callbacks included, before any data is shown or saved.
            LoginMgr.CheckAdminCurUser(Session, Response, IsCallback)


            If Not Page.IsPostBack Then
                Display()
            End If
        Catch ex As Exception
            FlWeb.UtilDevex.ShowEx(Status, ex, Resources.MainResource.ErrorColon)
        End Try
    End Sub

#Region "Data setup"
    Sub Display()
        Try
            ' Defaults to -1 so that, with an empty table, the hidden field still holds a value
            ' for SaveRecord to look up.
            OID.Value = "-1"
            If aConfigDB.GetCount(aTable) > 0 Then
                aRow = aConfigDB.GetFirstRow(aTable)
                If aRow IsNot Nothing Then
                    OID.Value = aRow("oid")
                    EnableLDAP.Checked = GetDBBoolean(aRow("enableldap"))
                Else
                    Status.Text = Resources.MainResource.NoDataReturned
                End If
            End If

            LDAPOID.Value = "-1"
            If aConfigDB.GetCount(aLDAPTable) > 0 Then
                aRow = aConfigDB.GetFirstRow(aLDAPTable)
                If aRow IsNot Nothing Then
                    LDAPOID.Value = aRow("oid")
                    DomainName.Text = FixNull(aRow("domainname"))
                    UserID.Text = FixNull(aRow("userid"))

                    ' Tests the settings oid. When no settings row was loaded it stays -1, so the
                    ' show-password button is hidden and the password span is displayed.
                    If OID.Value = -1 Then ' add, then hide ShowPassword button
                        ShowPassword.Visible = False
                        DisplayPasswordSpan(True, passwordspan, PasswordFlag)
                    Else
                        ShowPassword.Visible = True
                        DisplayPasswordSpan(False, passwordspan, PasswordFlag)
                    End If
                Else
                    Status.Text = Resources.MainResource.NoDataReturned
                End If
            End If
        Catch ex As Exception
            FlWeb.UtilDevex.ShowEx(Status, ex, Resources.MainResource.ErrorColon)
        End Try
    End Sub

    Sub SaveRecord()
        Dim aSaved As Boolean = False
        Try

            ' Looks rows up by the oids Display stored; a table with no matching row is skipped
            ' without error.
            aDT = aConfigDB.GetDTByOID(aTable, OID.Value)
            If aDT.Rows.Count > 0 Then
                aRow = aDT.Rows(0)
                aRow.BeginEdit()
                aRow("enableldap") = SetDBBoolean(EnableLDAP.Checked)
                aRow.EndEdit()
                aConfigDB.UpdateDT(aDT)
                aSaved = True
            End If

            aDT = aConfigDB.GetDTByOID(aLDAPTable, LDAPOID.Value)
            If aDT.Rows.Count > 0 Then
                aRow = aDT.Rows(0)
                aRow.BeginEdit()
                aRow("domainname") = Trim(DomainName.Text)
                ' Unless the flag is "1", the stored user id and password stay unchanged; the
                ' password is stored as typed, not trimmed.
                If PasswordFlag.Value = "1" Then
                    aRow("userid") = Trim(UserID.Text)
                    aRow("userpassword") = UserPassword.Text
                End If
                aRow.EndEdit()
                aConfigDB.UpdateDT(aDT)
                aSaved = True
            End If

            ' Shown once either table had a matching row to save.
            Status.Text = If(aSaved, Resources.MainResource.DataSaved, Resources.MainResource.NoDataReturned)
        Catch ex As Exception
            FlWeb.UtilDevex.ShowEx(Status, ex, Resources.MainResource.ErrorColon)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Any parameter other than "clear" saves the record, so the client decides which action runs.
    ''' </summary>
    Protected Sub StatusPanel_Callback(ByVal source As Object, ByVal e As DevExpress.Web.ASPxClasses.CallbackEventArgsBase) Handles StatusPanel.Callback
        If e.Parameter = "clear" Then
            ClearText(Status)
        Else
            SaveRecord()
        End If
    End Sub

    ''' <summary>
    ''' "password" toggles the password span and flag; any other parameter only clears the status
    ''' text.
    ''' </summary>
    Protected Sub PasswordPanel_Callback(ByVal source As Object, ByVal e As DevExpress.Web.ASPxClasses.CallbackEventArgsBase) Handles PasswordPanel.Callback
        If e.Parameter = "password" Then
            TogglePasswordSpan(passwordspan, PasswordFlag)
        Else
            ClearText(Status)
        End If
    End Sub

End Class
