' Reads and writes rows of the fl_transmission_option table through the AccessDB base class, using
' the config database connection set in the constructor. Lookups join fl_user on transmissionOid
' to find a user's option row or the auto-delete senders, and return DataRows, DataTables or
' Hashtable collections. Inserts and updates share the public aRow and aDT fields: a method first
' loads aDT and points aRow at a row, then one of the Populate helpers fills aRow, and
' UpdateDT(aDT) saves it. Each call replaces aDT and aRow, so values left there by an earlier call
' do not survive the next one.
Imports System
Imports System.Collections
Imports System.Data
Imports ObleTo

Public Class TransmissionOptionMgr
  Inherits AccessDB
  ''' <summary>
  ''' aDT and aRow are working state shared by the methods below; the Populate helpers write into
  ''' whatever row aRow holds.
  ''' </summary>
  Public aSQL As String
  Public aDT As DataTable
  Public aRow As DataRow
  Public aTransList As Collection
  Public aTransmissionOption As Hashtable
  Private aTableName As String = "fl_transmission_option"

  Public Sub New()
    ' The connection string must be set before any query; a failure here is rethrown to the caller
    ' unchanged.
    Try
      SetConnStr(UtilConstants.ConfigDBConnStr)
    Catch ex As Exception
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Gathers one Hashtable per user whose option has autodelete on, holding the option oid, the
  ''' delete delay in minutes and the user's email.
  ''' </summary>
  Public Function GetDeleteSender() As Collection
    Dim sCol As New Collection
    Dim sHashtable As Hashtable
    Dim aQuery As String = "SELECT fl_transmission_option.oid as transmission_option_oid, fl_transmission_option.AutoDeleteHour as AutoDeleteHour, fl_transmission_option.AutoDeleteMin as AutoDeleteMin, fl_user.email as email FROM fl_user, fl_transmission_option WHERE fl_user.transmissionOid = fl_transmission_option.oid and fl_transmission_option.autodelete = true"
    Try
      aDT = GetDT(aQuery)
      ' If the query or any row fails, the empty Catch lets the collection built so far be
      ' returned instead of an error.
      For Each aRow In aDT.Rows
        ' Rows whose email is blank after UtilCommon.FixNull are left out.
        If UtilCommon.FixNull(aRow("email")) <> "" Then
          sHashtable = New Hashtable
          sHashtable.Add("transmission_option_oid", aRow("transmission_option_oid"))
          ' Hours and minutes are folded into one minute count: AutoDeleteHour 2 and AutoDeleteMin
          ' 15 give 15 + 2 * 60 = 135.
          sHashtable.Add("AutoDeleteMin", aRow("AutoDeleteMin") + (aRow("AutoDeleteHour") * 60))
          sHashtable.Add("email", aRow("email"))
          sCol.Add(sHashtable)
        End If
      Next
    Catch ex As Exception
    End Try
    GetDeleteSender = sCol
  End Function

  Public Function GetTransmissionList() As DataTable
    GetTransmissionList = GetDTAll(aTableName)
  End Function

  ''' <summary>
  ''' Returns the first option row linked to the user with this email, or Nothing when no user or
  ''' linked row matches.
  ''' </summary>
  Public Function GetTransmissionOption(ByVal email As String) As DataRow
    Dim psSQL As String

    ' Single quotes in the email are doubled so the value stays inside the SQL string literal.
    psSQL = "SELECT fl_transmission_option.* FROM fl_user, fl_transmission_option WHERE fl_user.transmissionOid = fl_transmission_option.oid and fl_user.email = '" & Replace(email, "'", "''") & "'"
    aDT = GetDT(psSQL)
    If aDT.Rows.Count > 0 Then
      GetTransmissionOption = aDT.Rows(0)
    Else
      GetTransmissionOption = Nothing
    End If

  End Function

  ''' <summary>
  ''' Copies each listed setting from the Hashtable into aRow by column name; aRow must already hold
  ''' the target row.
  ''' </summary>
  Public Sub PopulateRow(ByVal inTransmissionOption As Hashtable)
    aRow("TransmissionGpName") = inTransmissionOption("TransmissionGpName")
    aRow("IsDefault") = inTransmissionOption("IsDefault")
    aRow("SendSMS") = inTransmissionOption("SendSMS")
    aRow("SendEmail") = inTransmissionOption("SendEmail")
    aRow("SendEmailMSvrOid") = inTransmissionOption("SendEmailMSvrOid")
    aRow("RouteUserChk") = inTransmissionOption("RouteUserChk")
    aRow("RouteUser") = inTransmissionOption("RouteUser")
    aRow("RouteUserMSvrOid") = inTransmissionOption("RouteUserMSvrOid")
    aRow("SuccessTransReport") = inTransmissionOption("SuccessTransReport")
    aRow("SuccessTransReportMSvrOid") = inTransmissionOption("SuccessTransReportMSvrOid")
    aRow("ReplaceWordsChk") = inTransmissionOption("ReplaceWordsChk")
    aRow("MessageChk") = inTransmissionOption("MessageChk")
    aRow("MessageSettings") = inTransmissionOption("MessageSettings")
    aRow("SubjectChk") = inTransmissionOption("SubjectChk")
    aRow("SubjectSettings") = inTransmissionOption("SubjectSettings")
    aRow("RecipientChk") = inTransmissionOption("RecipientChk")
    aRow("RecipientSettings") = inTransmissionOption("RecipientSettings")
    aRow("SendBodyTextOnly") = inTransmissionOption("SendBodyTextOnly")
    aRow("SendFailToServer") = inTransmissionOption("SendFailToServer")
    aRow("SendFailToServerMSvrOid") = inTransmissionOption("SendFailToServerMSvrOid")
    aRow("FailureRetries") = inTransmissionOption("FailureRetries")
    aRow("FailureTransReport") = inTransmissionOption("FailureTransReport")
    aRow("FailureTransReportMSvrOid") = inTransmissionOption("FailureTransReportMSvrOid")
    aRow("AutoDelete") = inTransmissionOption("AutoDelete")
    aRow("AutoDeleteHour") = inTransmissionOption("AutoDeleteHour")
    aRow("AutoDeleteMin") = inTransmissionOption("AutoDeleteMin")
    aRow("RetryHour") = inTransmissionOption("RetryHour")
    aRow("RetryMin") = inTransmissionOption("RetryMin")
    aRow("SendMethod") = inTransmissionOption("SendMethod")
    aRow("SendModem") = inTransmissionOption("SendModem")

  End Sub

  ''' <summary>
  ''' Adds a new option row named from the Hashtable; only TransmissionGpName is taken from the
  ''' input, and the other settings come from the current default row.
  ''' </summary>
  Public Sub AddTransmissionOption(ByVal inTransmissionOption As Hashtable)
    Dim defaultRow As DataRow

    aSQL = "SELECT * FROM fl_transmission_option WHERE IsDefault = true"
    aDT = GetDT(aSQL)
    ' With a default row present, its settings are copied from the first such row; otherwise fixed
    ' values from PopulateDefaultRow are used.
    If aDT.Rows.Count > 0 Then
      defaultRow = aDT.Rows(0)
      aRow = aDT.NewRow()
      aRow("TransmissionGpName") = inTransmissionOption("TransmissionGpName")
      ' aRow must be the new row before this call, because PopulateNewRow writes into aRow.
      PopulateNewRow(defaultRow)
      aDT.Rows.Add(aRow)
      UpdateDT(aDT)
    Else
      aRow = aDT.NewRow()
      aRow("TransmissionGpName") = inTransmissionOption("TransmissionGpName")
      PopulateDefaultRow()
      aDT.Rows.Add(aRow)
      UpdateDT(aDT)
    End If
  End Sub

  ''' <summary>
  ''' Copies every setting from oldRow into aRow, except that IsDefault is forced to False, so the
  ''' copy never becomes a second default row.
  ''' </summary>
  Private Sub PopulateNewRow(ByVal oldRow As DataRow)

    aRow("IsDefault") = False
    aRow("SendSMS") = oldRow("SendSMS")
    aRow("SendEmail") = oldRow("SendEmail")
    aRow("SendEmailMSvrOid") = oldRow("SendEmailMSvrOid")
    aRow("RouteUserChk") = oldRow("RouteUserChk")
    aRow("RouteUser") = oldRow("RouteUser")
    aRow("RouteUserMSvrOid") = oldRow("RouteUserMSvrOid")
    aRow("SuccessTransReport") = oldRow("SuccessTransReport")
    aRow("SuccessTransReportMSvrOid") = oldRow("SuccessTransReportMSvrOid")
    aRow("ReplaceWordsChk") = oldRow("ReplaceWordsChk")
    aRow("MessageChk") = oldRow("MessageChk")
    aRow("MessageSettings") = oldRow("MessageSettings")
    aRow("SubjectChk") = oldRow("SubjectChk")
    aRow("SubjectSettings") = oldRow("SubjectSettings")
    aRow("RecipientChk") = oldRow("RecipientChk")
    aRow("RecipientSettings") = oldRow("RecipientSettings")
    aRow("SendBodyTextOnly") = oldRow("SendBodyTextOnly")
    aRow("SendFailToServer") = oldRow("SendFailToServer")
    aRow("SendFailToServerMSvrOid") = oldRow("SendFailToServerMSvrOid")
    aRow("FailureRetries") = oldRow("FailureRetries")
    aRow("FailureTransReport") = oldRow("FailureTransReport")
    aRow("FailureTransReportMSvrOid") = oldRow("FailureTransReportMSvrOid")
    aRow("AutoDelete") = oldRow("AutoDelete")
    aRow("AutoDeleteHour") = oldRow("AutoDeleteHour")
    aRow("AutoDeleteMin") = oldRow("AutoDeleteMin")
    aRow("RetryHour") = oldRow("RetryHour")
    aRow("RetryMin") = oldRow("RetryMin")
    aRow("SendMethod") = oldRow("SendMethod")
    aRow("SendModem") = oldRow("SendModem")
  End Sub

  ''' <summary>
  ''' Fills aRow with fixed starting values, used when no row is marked default; IsDefault stays
  ''' False here too.
  ''' </summary>
  Private Sub PopulateDefaultRow()
    aRow("IsDefault") = False
    aRow("SendSMS") = True
    aRow("SendEmail") = False
    aRow("SendEmailMSvrOid") = 1
    aRow("RouteUserChk") = False
    aRow("RouteUser") = ""
    aRow("SuccessTransReport") = False
    aRow("SuccessTransReportMSvrOid") = 1
    aRow("ReplaceWordsChk") = False
    aRow("MessageChk") = True
    aRow("MessageSettings") = "{MessageText}"
    aRow("SubjectChk") = True
    aRow("SubjectSettings") = "{SubjectText}"
    aRow("RecipientChk") = True
    aRow("RecipientSettings") = "{RecipientNumber}"
    aRow("SendBodyTextOnly") = True
    aRow("SendFailToServer") = False
    aRow("SendFailToServerMSvrOid") = 1
    aRow("FailureRetries") = 3
    aRow("FailureTransReport") = False
    aRow("FailureTransReportMSvrOid") = 1
    aRow("AutoDelete") = False
    aRow("AutoDeleteHour") = 0
    aRow("AutoDeleteMin") = 0
    aRow("RetryHour") = 0
    aRow("RetryMin") = 0
    aRow("SendMethod") = 1
    aRow("SendModem") = ""
  End Sub

  Public Sub RemoveTransmissionOption(ByVal oid As Long)
    DeleteList(aTableName, "oid", oid, "")
  End Sub

  ''' <summary>
  ''' The oid text goes through Val and CLng, so a leading number is kept ("12abc" becomes 12) and
  ''' non-numeric text becomes 0.
  ''' </summary>
  Public Sub UpdateTransmissionGroupName(ByVal oid As String, ByVal TransmissionGpName As String)
    aDT = GetDT("SELECT * FROM " & aTableName & " WHERE oid = " & CLng(Val(oid)))
    If aDT.Rows.Count > 0 Then
      aRow = aDT.Rows(0)
      ' BeginEdit and EndEdit wrap the change so the row is marked modified before UpdateDT writes
      ' it back.
      aRow.BeginEdit()
      aRow("TransmissionGpName") = TransmissionGpName
      aRow.EndEdit()
      UpdateDT(aDT)
    End If
  End Sub

  ''' <summary>
  ''' When the input marks this option as default, the IsDefault flag is first cleared on every row;
  ''' PopulateRow then sets the flag on this row alone.
  ''' </summary>
  Public Sub UpdateTransmissionOption(ByVal inTransmissionOption As Hashtable)


    Dim IsDefault As Boolean = inTransmissionOption("IsDefault")

    If IsDefault Then
      ExecSQL("UPDATE " & aTableName & " SET IsDefault = 0")
    End If

    ' Nothing is written when no row has the given oid, though the clearing of IsDefault above has
    ' already run.
    aDT = GetDT("SELECT * FROM " & aTableName & " WHERE oid = " & CLng(Val(inTransmissionOption("oid"))))
    If aDT.Rows.Count > 0 Then
      aRow = aDT.Rows(0)
      aRow.BeginEdit()
      Me.PopulateRow(inTransmissionOption)
      aRow.EndEdit()
      UpdateDT(aDT)
    End If

  End Sub

  ''' <summary>
  ''' Returns the matching rows as a DataTable, which is empty when no oid matches.
  ''' </summary>
  Public Function GetTransmissionOptionByOid(ByVal Oid As String) As DataTable
    Dim psSQL As String
    psSQL = "SELECT * FROM fl_transmission_option WHERE oid = " & CLng(Val(Oid))
    GetTransmissionOptionByOid = GetDT(psSQL)
  End Function
End Class
