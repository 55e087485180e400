' An administrator page that shows the stored database connection settings and lets the user
' switch between an Access file and SQL Server, test a connection, save the settings and start a
' file backup. Page_Load checks the session user's role when web sessions are on, loads the
' settings once and caches them in Session("aDBServer"). The radio handlers reload that cached
' object and re-render it through Display. Save and Test both build a fresh DBServer from the form
' through PopulateDBServerInfo, so aUpdateDBServer must be created before that call.
#Region " Imports "
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports QuaroRel
Imports FLWeb
#End Region


Partial Public Class DatabaseSettings
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' ASP.NET creates a new page object for each request, so these fields are empty on every
    ''' postback; the current settings survive between requests only through Session("aDBServer").
    ''' </summary>
    Private aMgr As DBServerInfoMgr
    Private aDBServer As DBServer
    ''' <summary>
    ''' Filled from the form fields by PopulateDBServerInfo; Save and Test assign a new DBServer
    ''' here before calling it.
    ''' </summary>
    Private aUpdateDBServer As DBServer

    ' Radio Button Values
    Const WIN_AUTH_LABLE As String = "Windows"
    Const SQL_AUTH_LABLE As String = "SQL Server"
    Const ACCESS_TXT As String = "MS Access File Path:"
    Const SQL_TXT As String = "MS SQL Hostname/IP:"
    Const ACCESS_LABEL As String = "Microsoft Access File Database"
    Const SQL_LABEL As String = "Microsoft SQL Server Database"
    Const STATUS_TXT As String = "Data saved."


#Region "Constructor"

    Sub New()
        aMgr = New DBServerInfoMgr()

    End Sub

#End Region

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try

            If UtilConstants.WEB_SESSION Then
                UtilCommon.aSessionUser = CType(Session("User"), User)
                If UtilCommon.aSessionUser Is Nothing Then
                    Response.Redirect("Out.aspx")
                End If
                ' Both checks end in a redirect, so only a logged-in user whose role is "Admin"
                ' reaches the settings.
                If Not UtilCommon.aSessionUser.UserRole.Equals("Admin") Then
                    Response.Redirect("Out.aspx")
                End If
            End If

            ' The store is read only on the first load; postbacks work from the session copy and
            ' the controls' posted values.
            If (Not Page.IsPostBack) Then

                aDBServer = aMgr.GetServerInfo()
                Session("aDBServer") = aDBServer

                Display()

            End If

        Catch ex As Exception
            UtilWeb.ShowEx(Status, ex)
        End Try

    End Sub

#Region "Save the DB Configuration"
    Protected Sub SaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        Try
            ' Runs in both modes because PopulateDBServerInfo may convert this text with CType; it
            ' aborts before any object is built.
            If Not IsNumeric(BackupDaysText.Text) Then
                Status.Text = "File Back Up Days is not Numeric. Saving aborted."
                Exit Sub
            End If

            aUpdateDBServer = New DBServer()
            PopulateDBServerInfo()
            aMgr.UpdateServerInfo(aUpdateDBServer)
            ' The saved object becomes the current and cached settings, so later radio postbacks
            ' start from what was just saved.
            aDBServer = aUpdateDBServer
            Session("aDBServer") = aDBServer

            Display()
            Status.Text = STATUS_TXT

        Catch ex As Exception
            UtilWeb.ShowEx(Status, ex)
        End Try
    End Sub


    ''' <summary>
    ''' Populate the configuration object.  Only relevant fields will be populated
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub PopulateDBServerInfo()

        ' The stored settings are read again so the backup-day count can be compared with the
        ' value held in the store rather than the session copy.
        aDBServer = aMgr.GetServerInfo()

        aUpdateDBServer.UserID = Trim(SQLUserID.Text)
        aUpdateDBServer.Password = Trim(SQLPassword.Text)

        If AccessRadio.Checked Then
            aUpdateDBServer.DBType = 1
            aUpdateDBServer.Server = Trim(DBPath.Text)
            aUpdateDBServer.BackupDays = CType(BackupDaysText.Text, Integer)

            ' Example: stored 7, form 10 sets LastBackupDate to Now; if both are 7, LastBackupDate
            ' is not assigned here.
            If (aDBServer.BackupDays <> CType(BackupDaysText.Text, Integer)) Then
                aUpdateDBServer.LastBackupDate = Now
            End If

        ElseIf SQLRadio.Checked Then
            aUpdateDBServer.DBType = 2
            aUpdateDBServer.Server = Trim(DBPath.Text)
            ' If neither authentication radio is checked, AuthType is left unassigned.
            If WinAuthRadio.Checked Then
                aUpdateDBServer.AuthType = 1
            End If
            If SQLAuthRadio.Checked Then
                aUpdateDBServer.AuthType = 2
            End If
        End If

    End Sub
#End Region

#Region "Display the Server Info"
    Protected Sub Display()
        ' Display renders only aDBServer, so callers must set that field first.
        TDCurSvr.InnerText = aDBServer.Server

        ' If DB_TYPE is Access
        If aDBServer.DBType = 1 Then
            TDDBText.InnerText = ACCESS_TXT
            AccessFile.Visible = True

            TDCurDBType.InnerText = ACCESS_LABEL

            TDCurUser.Visible = False
            TDCurUserNameField.Visible = False
            TDCurAuthLabel.Visible = False
            TDCurAuthField.Visible = False

            AccessRadio.Checked = True

            TDUserName.Visible = False
            TDUserNameField.Visible = False
            TDPwdLabel.Visible = True
            TDPwdField.Visible = True

            WinAuthRadio.Visible = False
            SQLAuthRadio.Visible = False

            TDBackupDaysRow.Visible = True
            TDFileBackUpLabel.Visible = True


            BackupDaysText.Text = CType(aDBServer.BackupDays, String)
            Label1.Text = "Last Backup Date: " & CType(aDBServer.LastBackupDate, String)
        End If

        ' If DB_TYPE is MS SQL
        If aDBServer.DBType = 2 Then
            TDDBText.InnerText = SQL_TXT
            AccessFile.Visible = False

            TDCurDBType.InnerText = SQL_LABEL
            SQLRadio.Checked = True


            WinAuthRadio.Visible = True
            SQLAuthRadio.Visible = True

            TDBackupDaysRow.Visible = False
            TDFileBackUpLabel.Visible = False

            ' The posted radio state can also pick a block; both conditions are tested separately,
            ' so when both blocks run the SQL-login block runs last and its settings win.
            If aDBServer.AuthType = 1 Or WinAuthRadio.Checked Then
                WinAuthRadio.Checked = True
                TDCurUser.Visible = False
                TDCurUserNameField.Visible = False
                TDCurAuthLabel.Visible = True
                TDCurAuthField.Visible = True
                TDCurAuthField.InnerText = WIN_AUTH_LABLE
                DisplayLogonFields(False)
            End If

            If aDBServer.AuthType = 2 Or SQLAuthRadio.Checked Then
                SQLAuthRadio.Checked = True
                TDCurUser.Visible = True
                TDCurUserNameField.Visible = True
                TDCurUserNameField.InnerText = aDBServer.UserID
                TDCurAuthLabel.Visible = True
                TDCurAuthField.Visible = True
                TDCurAuthField.InnerText = SQL_AUTH_LABLE
                DisplayLogonFields(True)

            End If

        End If

        ' Runs in every case, overwriting any unsaved edits in these boxes with aDBServer's
        ' values.
        DBPath.Text = aDBServer.Server
        SQLUserID.Text = aDBServer.UserID
        SQLPassword.Text = aDBServer.Password

    End Sub

    Protected Sub AccessRadio_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles AccessRadio.CheckedChanged
        ' Only DBType of the cached object is changed, so the server and credentials shown come
        ' from the cached settings, not from unsaved form input.
        aDBServer = CType(Session("aDBServer"), DBServer)
        aDBServer.DBType = 1

        Display()
    End Sub

    Protected Sub SQLRadio_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SQLRadio.CheckedChanged
        aDBServer = CType(Session("aDBServer"), DBServer)
        aDBServer.DBType = 2
        AccessFile.Visible = False
        Display()
    End Sub

    ''' <summary>
    ''' Shows or hides the user-name and password label and field cells together.
    ''' </summary>
    Protected Sub DisplayLogonFields(ByVal visible As Boolean)
        TDUserName.Visible = visible
        TDUserNameField.Visible = visible
        TDPwdLabel.Visible = visible
        TDPwdField.Visible = visible
    End Sub


#End Region


    ' Test the DB Connection
    Protected Sub TestBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TestBtn.Click
        Try
            ' Builds settings from the form without saving them; aDBServer is reloaded inside
            ' PopulateDBServerInfo, but the session copy is not changed.
            aUpdateDBServer = New DBServer()
            PopulateDBServerInfo()
            Dim aDB As AbstractDB
            ' Any state other than the Access radio being checked uses SQLDB.
            If AccessRadio.Checked Then
                aDB = New AccessDB()
            Else
                aDB = New SQLDB()
            End If
            ' The connection string must be built before DatastoreConnString is passed to
            ' SetConnStr.
            aUpdateDBServer.ConstructConnectionStr()
            aDB.SetConnStr(aUpdateDBServer.DatastoreConnString)
            If aDB.TestConnection() Then
                Status.Text = "Database Connection Successful."
            Else
                Status.Text = "Database Connection Unsuccessful: " & aDB.DBStatus
            End If
        Catch ex As Exception
            UtilWeb.ShowEx(Status, ex)
        End Try
    End Sub

    Protected Sub WinAuthRadio_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinAuthRadio.CheckedChanged
        ' Only the logon fields change; Display is not called, so the current-settings cells keep
        ' their text until the next re-render.
        aDBServer = CType(Session("aDBServer"), DBServer)
        DisplayLogonFields(False)

    End Sub

    Protected Sub SQLAuthRadio_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SQLAuthRadio.CheckedChanged
        aDBServer = CType(Session("aDBServer"), DBServer)
        DisplayLogonFields(True)
    End Sub

    Protected Sub BackupBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackupBtn.Click
        Dim aLogMgr As New LogMgr
        ' The text returned by LogMgr is shown as the status and also decides whether the backup
        ' date is recorded.
        Status.Text = aLogMgr.BackUpFile()

        'Update fl_dbserver table's last_backup_dte column
        If Status.Text.Contains("Database access file backup.") Then
            ' The timestamp comes from the database's NOW function.
            aMgr.ExecSQL("UPDATE fl_dbserver SET last_backup_dte = NOW")
        End If


    End Sub

End Class
