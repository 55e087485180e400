Option Strict On

Imports System

''' <summary>
''' Loads and saves the single system configuration record in fl_sys_config through the inherited
''' AccessDB methods, mapping its columns to SysConfig properties.
''' </summary>
Public Class SysConfigMgr : Inherits AccessDB
    Private aSQL As String
    Private aDT As DataTable
    ''' <summary>
    ''' Shared between methods: GetSysConfig and UpdateSysConfig set it before PopulateSysConfig or
    ''' PopulateRow read or write it.
    ''' </summary>
    Private aRow As DataRow
    Private aTableName As String = "fl_sys_config"
    Private aSysConfig As SysConfig
    Public Sub New()
        SetConnStr(UtilConstants.ConfigDBConnStr)
    End Sub

    Public Sub SetConnectionStr(ByVal installedpath As String)
        ' Replaces the default connection string with one for the fluidcfg.mdb file in the data
        ' folder below installedpath.
        SetConnStr("Provider=Microsoft.Jet.OLEDB.4.0; Mode=ReadWrite|Share Deny None; Data Source=" & _
            installedpath & "\data\fluidcfg.mdb;Jet OLEDB:Database Password=YOUR_DB_PASSWORD;")
    End Sub

    Public Function GetSysConfig() As SysConfig
        aDT = GetDTAll(aTableName)
        aSysConfig = New SysConfig

        ' Only the first row is used; with no rows the returned object keeps its default values.
        If aDT.Rows.Count > 0 Then
            aRow = aDT.Rows(0)
            PopulateSysConfig()
        End If
        Return aSysConfig
    End Function

    Private Sub PopulateSysConfig()
        ' CLng, CInt and CBool throw on a database null, so every column read here except
        ' DefaultEmail must hold a value.
        aSysConfig.Oid = CLng(aRow("oid"))
        aSysConfig.Debug = CBool(aRow("Debug"))
        aSysConfig.MaintTiming = CInt(aRow("MaintTiming"))
        aSysConfig.ProcMsgTiming = CInt(aRow("ProcMsgTiming"))
        aSysConfig.DefaultEmail = UtilCommon.FixNull(aRow("DefaultEmail"))
        aSysConfig.UsePOP3 = CBool(aRow("UsePOP3"))
        aSysConfig.UseIntSMTP = CBool(aRow("UseIntSMTP"))
        aSysConfig.SmtpPort = CInt(aRow("SmtpPort"))
        aSysConfig.NeedAuth = CBool(aRow("NeedAuth"))
        aSysConfig.Pop3Port = CInt(aRow("Pop3Port"))
        aSysConfig.Pop3Timing = CInt(aRow("Pop3Timing"))
        aSysConfig.SmtpRemDupSender = CBool(aRow("SmtpRemDupSender"))
    End Sub

    ''' <summary>
    ''' Copies every setting except Oid; the parameter hides the field of the same name.
    ''' </summary>
    Private Sub PopulateRow(ByVal aSysConfig As SysConfig)
        aRow("Debug") = aSysConfig.Debug
        aRow("MaintTiming") = aSysConfig.MaintTiming
        aRow("ProcMsgTiming") = aSysConfig.ProcMsgTiming
        aRow("DefaultEmail") = UtilCommon.FixNull(aSysConfig.DefaultEmail)
        aRow("UsePOP3") = aSysConfig.UsePOP3
        aRow("UseIntSMTP") = aSysConfig.UseIntSMTP
        aRow("SmtpPort") = aSysConfig.SmtpPort
        aRow("NeedAuth") = aSysConfig.NeedAuth
        aRow("Pop3Port") = aSysConfig.Pop3Port
        aRow("Pop3Timing") = aSysConfig.Pop3Timing
        aRow("SmtpRemDupSender") = aSysConfig.SmtpRemDupSender
    End Sub

    Public Function UpdateSysConfig(ByVal aSysConfig As SysConfig) As Boolean
        aDT = GetDTAll(aTableName)
        ' An existing first row is edited in place, while an empty table gets a new row instead;
        ' either way UpdateDT saves the change.
        If aDT.Rows.Count > 0 Then
            aRow = aDT.Rows(0)
            aRow.BeginEdit()
            PopulateRow(aSysConfig)
            aRow.EndEdit()
            UpdateDT(aDT)
        Else
            aRow = aDT.NewRow
            PopulateRow(aSysConfig)
            aDT.Rows.Add(aRow)
            UpdateDT(aDT)
        End If
        ' True is returned whenever the method completes; a failed read or save throws instead of
        ' returning False.
        Return True
    End Function

End Class
