' Replacement for System.Data.OleDb.OleDbCommand on Jet (Access) files: runs the command with SQLite,
' after rewriting the Jet-only SQL the code sends (#date#, Now(), DateAdd).
Imports System.Globalization
Imports System.Text.RegularExpressions

Public Class OleDbCommand
    Inherits DbCommand

    Private ReadOnly aInner As New SqliteCommand()
    Private aConn As OleDbConnection
    Private aTransaction As DbTransaction
    Private aText As String = ""
    Private aRowSource As UpdateRowSource = UpdateRowSource.Both

    Public Sub New()
    End Sub

    Public Sub New(ByVal inSQL As String)
        aText = inSQL
    End Sub

    Public Sub New(ByVal inSQL As String, ByVal inConn As OleDbConnection)
        aText = inSQL
        aConn = inConn
    End Sub

    Public Overrides Property CommandText As String
        Get
            Return aText
        End Get
        Set(ByVal value As String)
            aText = value
        End Set
    End Property

    Public Overrides Property CommandTimeout As Integer
        Get
            Return aInner.CommandTimeout
        End Get
        Set(ByVal value As Integer)
            aInner.CommandTimeout = value
        End Set
    End Property

    Public Overrides Property CommandType As CommandType
        Get
            Return aInner.CommandType
        End Get
        Set(ByVal value As CommandType)
            aInner.CommandType = value
        End Set
    End Property

    Public Overrides Property DesignTimeVisible As Boolean
        Get
            Return aInner.DesignTimeVisible
        End Get
        Set(ByVal value As Boolean)
            aInner.DesignTimeVisible = value
        End Set
    End Property

    Public Overrides Property UpdatedRowSource As UpdateRowSource
        Get
            Return aRowSource
        End Get
        Set(ByVal value As UpdateRowSource)
            aRowSource = value
        End Set
    End Property

    Protected Overrides Property DbConnection As DbConnection
        Get
            Return aConn
        End Get
        Set(ByVal value As DbConnection)
            aConn = CType(value, OleDbConnection)
        End Set
    End Property

    Protected Overrides Property DbTransaction As DbTransaction
        Get
            Return aTransaction
        End Get
        Set(ByVal value As DbTransaction)
            aTransaction = value
        End Set
    End Property

    Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
        Get
            Return aInner.Parameters
        End Get
    End Property

    Protected Overrides Function CreateDbParameter() As DbParameter
        Return aInner.CreateParameter()
    End Function

    Public Overrides Sub Cancel()
        aInner.Cancel()
    End Sub

    ''' <summary>
    ''' Prepare does nothing here, while System.Data.OleDb prepares the command at the provider and
    ''' throws if the connection is not open.
    ''' </summary>
    Public Overrides Sub Prepare()
    End Sub

    Public Overrides Function ExecuteNonQuery() As Integer
        Bind()
        Return aInner.ExecuteNonQuery()
    End Function

    Public Overrides Function ExecuteScalar() As Object
        Bind()
        Return aInner.ExecuteScalar()
    End Function

    Protected Overrides Function ExecuteDbDataReader(ByVal behavior As CommandBehavior) As DbDataReader
        Bind()
        Return aInner.ExecuteReader(behavior)
    End Function

    ' Dates are stored to the second, as "yyyy-MM-dd HH:mm:ss".
    Private Sub Bind()
        aInner.Connection = If(aConn Is Nothing, Nothing, aConn.Inner)
        aInner.Transaction = CType(aTransaction, SqliteTransaction)
        ' System.Data.OleDb passes CommandText to the provider as written; here the text is
        ' rewritten for SQLite on each execution, and CommandText still returns the Jet form.
        aInner.CommandText = JetSql.Rewrite(aText)
        For Each aParam As DbParameter In aInner.Parameters
            If TypeOf aParam.Value Is Date Then aParam.Value = CDate(aParam.Value).AddTicks(-CDate(aParam.Value).Ticks Mod TimeSpan.TicksPerSecond)
        Next
    End Sub
End Class

' Jet SQL forms the code sends, in SQLite's words; quoted text stays as it is.
Friend Module JetSql
    Private ReadOnly aToken As New Regex("'(?:[^']|'')*'|#([^#']*)#|\bDateAdd\s*\(|\bNow\b(?:\s*\(\s*\))?", RegexOptions.IgnoreCase)
    Private ReadOnly aUnits As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"yyyy", "years"}, {"m", "months"}, {"d", "days"}, {"day", "days"}, {"h", "hours"}, {"n", "minutes"}, {"s", "seconds"}}

    Function Rewrite(ByVal inSQL As String) As String
        Dim aResult As New Text.StringBuilder()
        Dim aPos As Integer = 0
        Dim aMatch As Match = aToken.Match(inSQL)
        While aMatch.Success
            aResult.Append(inSQL, aPos, aMatch.Index - aPos)
            aPos = aMatch.Index + aMatch.Length
            If aMatch.Value.StartsWith("'") Then
                aResult.Append(aMatch.Value)
            ElseIf aMatch.Value.StartsWith("#") Then
                aResult.Append(Date.Parse(aMatch.Groups(1).Value, CultureInfo.InvariantCulture).ToString("\'yyyy-MM-dd HH:mm:ss\'"))
            ElseIf aMatch.Value.EndsWith("(") Then
                ' DateAdd(interval, number, date) -> datetime(date, (number) || ' unit')
                Dim aArgs As List(Of String) = SplitArgs(inSQL, aPos)
                ' For example, DateAdd('d', 7, x) becomes datetime(x, (7) || ' days'). An interval
                ' missing from aUnits throws KeyNotFoundException.
                aResult.Append("datetime(" & Rewrite(aArgs(2)) & ", (" & Rewrite(aArgs(1)) & ") || ' " & aUnits(aArgs(0).Trim().Trim(""""c, "'"c)) & "')")
            Else
                aResult.Append("datetime('now','localtime')")
            End If
            aMatch = aToken.Match(inSQL, aPos)
        End While
        Return aResult.Append(inSQL, aPos, inSQL.Length - aPos).ToString()
    End Function

    ' The arguments from inPos up to the closing parenthesis, which inPos then follows.
    Private Function SplitArgs(ByVal inSQL As String, ByRef inPos As Integer) As List(Of String)
        Dim aArgs As New List(Of String)
        Dim aDepth As Integer = 0
        Dim aQuoted As Boolean = False
        Dim aStart As Integer = inPos
        Do
            Dim aChar As Char = inSQL(inPos)
            inPos += 1
            If aChar = "'"c Then
                aQuoted = Not aQuoted
            ElseIf aQuoted Then
            ElseIf aChar = "("c Then
                aDepth += 1
            ElseIf aChar = ")"c AndAlso aDepth > 0 Then
                aDepth -= 1
            ElseIf aDepth = 0 AndAlso (aChar = ","c OrElse aChar = ")"c) Then
                aArgs.Add(inSQL.Substring(aStart, inPos - 1 - aStart))
                aStart = inPos
                If aChar = ")"c Then Return aArgs
            End If
        Loop
    End Function
End Module
