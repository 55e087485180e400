' Queues raw mail messages in a database table and drains them later. StoreMail saves one
' message's bytes as a blob row with the current time. BatchProcEmail reads the rows in oid order,
' passes each blob to LogMgr.ProcessEmail, and then deletes that row.
Option Strict On
Option Explicit On 

Imports FlShared
Imports QuaroRel
Imports System.Data
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports System.IO

Public Class ReceiveMailDB
    Inherits GenericDB

    Private aSQL As String
    Private aDT As DataTable
    Private aRow As DataRow
    Private aReceiveMailTable As String = "fl_receivemail"
    Private aLogMgr As New LogMgr

    Public Sub New()
        Me.SetConnStr(UtilElleVia.ReceiveMailDBConnStr, "System.Data.OleDb")
    End Sub


    ''' <summary>
    ''' Reads from position 0 wherever the caller left the stream, and closes the stream when done.
    ''' </summary>
    Public Sub StoreMail(ByVal inStream As MemoryStream)
        Dim aStoreDT As DataTable = Me.GetEmptyDT(Me.aReceiveMailTable, "oid")
        Dim aRow As DataRow = aStoreDT.NewRow
        Dim aBlob() As Byte

        aStoreDT.Rows.Add(aRow)
        aRow.BeginEdit()
        aRow.Item("logdate") = Now
        ' ReDim takes an upper bound, so Length - 1 gives exactly Length bytes; a 10-byte stream
        ' fills indices 0 to 9.
        ReDim aBlob(CType(inStream.Length - 1, Integer))
        inStream.Position = 0
        inStream.Read(aBlob, 0, aBlob.Length)
        inStream.Close()

        'Stuff in file as blob:
        aRow.Item("mailblob") = aBlob

        aRow.EndEdit()
        Me.UpdateDT(aStoreDT)
    End Sub

    Public Sub BatchProcEmail()
        Dim aBlob As Byte()
        Dim aMemStream As MemoryStream

        ' A row is deleted only after ProcessEmail returns, so an exception leaves that row and
        ' all later ones in the table for the next batch.
        Try
            aDT = Me.GetDTSort(aReceiveMailTable, "oid")
            For Each aRow In aDT.Rows
                aBlob = CType(aRow.Item("mailblob"), Byte())
                aMemStream = New MemoryStream(aBlob)
                aLogMgr.ProcessEmail(aMemStream)
                Me.DeleteListByOID(aReceiveMailTable, aRow.Item("oid").ToString)
            Next
        Catch ex As Exception
            FluidMailConstants.ErrLog("ReceiveMailDB:BatchProcEmail: " + ex.Message)
        End Try

    End Sub


End Class
