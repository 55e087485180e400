' Reads and writes rows of fl_smtp_domain as SMTPDomain objects. GetSMTPDomainList filters by
' domaintype, AddSMTPDomain appends a row, UpdateSMTPDomain rewrites the row with a matching oid,
' and removeSMTPDomain deletes by oid. The helpers populateSMTPDomain and populateRow read or
' write the shared aRow field, so aRow must be set just before each call.
Option Explicit On

Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Data.SqlClient


Public Class SMTPDomainMgr
    Inherits AccessDB

    Private Const aTableName As String = "fl_smtp_domain"
    Private aSQL As String = ""
    Private aDT As DataTable
    Private aRow As DataRow
    Private i As Integer
    Private aSMTPDomain As SMTPDomain

    Public Sub New()
        MyBase.New()
        Try
            Me.SetConnStr(UtilConstants.ConfigDBConnStr)
        Catch ex As Exception
            'Exception handling
        End Try
    End Sub

    Public Function GetSMTPDomainList(ByVal flag As Integer) As Collection

        aSQL = "SELECT * FROM fl_smtp_domain WHERE domaintype = " & flag
        aDT = Me.GetDT(aSQL)
        Dim aColl As New Collection

        ' The loop counter is the field i; when no row matches, an empty Collection is returned.
        For Me.i = 0 To aDT.Rows.Count - 1
            aRow = aDT.Rows(i)
            aSMTPDomain = New SMTPDomain
            populateSMTPDomain()
            aColl.Add(aSMTPDomain)
        Next

        Return aColl
    End Function

    Private Sub populateSMTPDomain()
        aSMTPDomain.Oid = aRow("oid")
        aSMTPDomain.DomainName = aRow("domainname")
        aSMTPDomain.DomainType = aRow("domaintype")
    End Sub

    Public Sub AddSMTPDomain(ByVal aSMTPDomain As SMTPDomain)

        ' The whole table is loaded so that NewRow gives a row with the table's columns; the
        ' passed oid is not copied into it.
        aDT = Me.GetDTAll(aTableName)
        aRow = aDT.NewRow
        populateRow(aSMTPDomain)
        aDT.Rows.Add(aRow)
        Me.UpdateDT(aDT)
    End Sub

    Public Sub UpdateSMTPDomain(ByVal aSMTPDomain As SMTPDomain)
        aSQL = "SELECT * FROM fl_smtp_domain WHERE oid = " & aSMTPDomain.Oid
        aDT = Me.GetDT(aSQL)
        ' When no row has that oid, nothing is written.
        If aDT.Rows.Count > 0 Then
            aRow = aDT.Rows(0)
            populateRow(aSMTPDomain)
            Me.UpdateDT(aDT)
        End If
    End Sub

    Private Sub populateRow(ByVal aSMTPDomain As SMTPDomain)
        aRow("domainname") = aSMTPDomain.DomainName
        ' Only name and type are copied; the oid column is left as it is.
        aRow("domaintype") = aSMTPDomain.DomainType
    End Sub

    Public Sub removeSMTPDomain(ByVal oid As Long)
        Me.DeleteList(aTableName, "oid", oid, "")
    End Sub



End Class
