''' <summary>
''' Holds the database server settings that DBServerInfoMgr loads. Server, UserID and Password come
''' from the ServerInfo base, while ADUserID and ADPassword are separate fields that only isADSet
''' checks. ConstructConnectionStr must run before DatastoreConnString is read. For DBType 1 it
''' builds a Jet OLE DB string with Server as the file path and adds the password only when it is
''' non-empty. For DBType 2 with AuthType 2 it builds a SQL login string from UserID and Password;
''' with AuthType 1 it builds an integrated-security string. Any other combination leaves the
''' previous value, "" on a fresh instance. LastBackupDate starts at Date's default value when never
''' set.
''' </summary>
Public Class DBServer
    Inherits ServerInfo

    Private aDatastoreConnString As String = ""
    Private aUserID As String = ""
    Private aPassword As String = ""
    Private aDBType As Integer = 0
    Private aAuthType As Integer = 0
    Private aBackupDays As Integer = 0
    Private aLastBackupDate As Date

    Public Property DatastoreConnString() As String
        Get
            Return aDatastoreConnString
        End Get
        Set(ByVal Value As String)
            aDatastoreConnString = Value
        End Set
    End Property

    Public Property ADUserID() As String
        Get
            Return aUserID
        End Get
        Set(ByVal Value As String)
            aUserID = Value
        End Set
    End Property

    Public Property ADPassword() As String
        Get
            Return aPassword
        End Get
        Set(ByVal Value As String)
            aPassword = Value
        End Set
    End Property

    Public ReadOnly Property isADSet() As Boolean
        Get
            Dim list As String() = {Server, aUserID, aPassword}

            Return CheckBlankList(list)

        End Get
    End Property
   

    Public Property DBType() As Integer
        Get
            Return aDBType
        End Get
        Set(ByVal Value As Integer)
            aDBType = Value
        End Set
    End Property
    Public Property AuthType() As Integer
        Get
            Return aAuthType
        End Get
        Set(ByVal Value As Integer)
            aAuthType = Value
        End Set
    End Property
    Public Property BackupDays() As Integer
        Get
            Return aBackupDays
        End Get
        Set(ByVal Value As Integer)
            aBackupDays = Value
        End Set
    End Property
    Public Property LastBackupDate() As Date
        Get
            Return aLastBackupDate
        End Get
        Set(ByVal Value As Date)
            aLastBackupDate = Value
        End Set
    End Property

    Public Sub ConstructConnectionStr()
        Select Case DBType
            Case 1
                DatastoreConnString = "Provider=Microsoft.Jet.OLEDB.4.0; Mode=Read|Write; " + "Data Source=" + Server
                If Password <> "" Then
                    DatastoreConnString += ";Jet OLEDB:Database Password=" + Password + ";"
                End If

            Case 2
                If AuthType = 2 Then
                    DatastoreConnString = "Data Source=" + Server + ";Initial Catalog=FluidSMS" + ";User Id=" + UserID + ";Password=" + Password + ";"

                ElseIf AuthType = 1 Then
                    DatastoreConnString = "Data Source=" + Server + ";Initial Catalog=FluidSMS;integrated security=SSPI;persist security info=False;Trusted_Connection=Yes;"
                End If

        End Select
    End Sub
End Class
