' Pulls mail from each active POP3 account, parses every message with CDO and writes one PENDING
' row for each accepted recipient into fl_smsout. It also keeps a message store in fl_pop_msg:
' AddMessage turns a MailMessage into MIME text and inserts it, GetMessageList and GetMessage read
' rows back through PopulatePOPMessage, and DeleteMessage removes one. The dt, dr and aPOPMessage
' fields are scratch state shared by these methods, so one instance should not run two of them at
' once.
Imports System.IO
Imports System.Web

Imports ZaltaVo
Imports LogLib
Imports FluidPOP3

Public Class POPMgr

#Region "Declaration Section"

	Private dt As DataTable
	Private dr As DataRow

	Private aPOPMessage As POPMessage
	Private aProcessMgr As ProcessMgr

#End Region

#Region "Initiliazation"

	Public Sub New()
		aProcessMgr = New ProcessMgr
	End Sub

#End Region

	''' <summary>
	''' Every server's status row is written back on each pass, but an inactive server keeps the
	''' status it already had. SUCCESS only means the login worked; emails that failed one by one do
	''' not change it.
	''' </summary>
	Public Sub ConnectPOPSvr(ByVal aSysConfig As SysConfig)
		Dim aPOPMgr As New Pop3Mgr

		'Get Server Info from DB
		Dim aMailServerInfoMgr As New MailServerInfoMgr
		Dim aServerInfoList As Collection = aMailServerInfoMgr.GetServerInfoList(2, False)
		For Each aServerInfo As ServerInfo In aServerInfoList
			If aServerInfo.Active Then
				If aPOPMgr.ConnectPOP3Svr(aServerInfo.Server, CInt(aServerInfo.Port), aServerInfo.UserID, aServerInfo.Password, True) Then

					UtilServiceMessage.DebugPOPLog("SessionLog:" & aPOPMgr.SessionLog)

					'Process Email
                    Dim aEmailList As Collection = aPOPMgr.EmailList
                    If aEmailList.Count > 0 Then
                        ' The collection is 1-based, so the loop runs from 1 To Count.
                        For i As Integer = 1 To aEmailList.Count
                            ' An exception from one email is logged and the loop moves on to the next.
                            Try
                                ProcessEmail(CStr(aEmailList(i)))
                            Catch aEx As Exception
                                UtilServiceMessage.ErrPOPLog("PopMgr:ConnectPOPSvr:" & aEx.Message)
                            End Try
                        Next
                    End If

					aServerInfo.Status = "SUCCESS"
				Else
					UtilServiceMessage.DebugPOPLog("SessionLog:" & aPOPMgr.SessionLog)
					UtilServiceMessage.DebugPOPLog("ExceptionLog:" & aPOPMgr.ExceptionLog)

					aServerInfo.Status = "FAILURE"
				End If
			End If

			'Update Status
			aMailServerInfoMgr.UpdateServerInfo(aServerInfo)
		Next
	End Sub


#Region "Process and Dump email to DB"

	''' <summary>
	''' A new SysConfig is read for every email, so configuration changes take effect from the next
	''' message on.
	''' </summary>
	Public Sub ProcessEmail(ByVal mimeStr As String)

		Dim aCDO As New CDO.Message
		Dim myStream As ADODB.Stream
		myStream = aCDO.GetStream
		myStream.Type = ADODB.StreamTypeEnum.adTypeText
		myStream.WriteText(mimeStr)

		myStream.Flush()
		myStream.Close()

		Dim aSysConfigMgr As New SysConfigMgr
		Dim aSysConfig As SysConfig = aSysConfigMgr.GetSysConfig

        DumpDB(aCDO, aSysConfig)
    End Sub
    ''' <summary>
    ''' Writes one fl_smsout row for each recipient that ProcessRecipList yields and
    ''' ProcessRecipient accepts.
    ''' </summary>
    Friend Sub DumpDB(ByVal aMsg As CDO.Message, ByVal aSysConfig As SysConfig)

        Dim aSenderStr As String = aProcessMgr.ExtractEmailAddresses(aMsg.From)
        UtilServiceMessage.DebugPOPLog("LogMgr:DumpDB:sender:" & aSenderStr)

		' Messages with a null sender, meaning "<>" or an empty From as used by bounce notices,
		' are dropped before any recipient is processed.
		If Trim(aSenderStr) = "<>" Or Trim(aMsg.From) = "" Or Trim(aMsg.From) = "<>" Then
			Exit Sub
		End If

		Dim aRecipList As Collection = aProcessMgr.ProcessRecipList(aMsg, aSysConfig)
		UtilServiceMessage.DebugPOPLog("LogMgr:DumpDB:aRecipList:" & CStr(aRecipList.Count))

        ' The whole fl_smsout table is loaded to get a DataTable with its schema for NewRow. Rows
        ' added to it are saved through UpdateDT.
        Dim aSQL As String = "SELECT * FROM fl_smsout"

		' The handler wraps the whole loop. A failure stops the remaining recipients, while rows
		' already saved by earlier UpdateDT calls stay in place.
		Try
			dt = FluidMgr.aLogDB.aDB.GetDT(aSQL)
			UtilServiceMessage.DebugPOPLog("LogMgr:DumpDB:RowCount:" & CStr(dt.Rows.Count))
			For Each aRecipient As String In aRecipList
				' Recipients that ProcessRecipient rejects are skipped, and empty ones are skipped
				' with no log line.
				If aProcessMgr.ProcessRecipient(aRecipient) Then
					'Insert
					dr = dt.NewRow
					dr("LogDate") = Now
					dr("Recipient") = Trim(aRecipient)
					dr("EmailTo") = aMsg.To
					dr("EmailCc") = aMsg.CC
					dr("EmailBcc") = aMsg.BCC
					dr("Message") = aMsg.TextBody.Trim
					dr("Status") = "PENDING"
					dr("Sender") = aProcessMgr.ExtractEmailAddresses(aMsg.From)
                    dr("Charset") = aMsg.TextBodyPart.Charset
                    dr("Remark") = ""
                    dr("Subject") = aMsg.Subject.Trim
                    dr("Retries") = 0

					' GetStream returns the whole message as MIME text, and the stream is closed
					' after each read.
					With aMsg.GetStream
						dr("MimeMessage") = .ReadText
						.Close()
					End With
					dr("TransMode") = ""

					dr("UpdateDate") = Now

					dt.Rows.Add(dr)
					' Saving after each row commits recipients one at a time rather than as a
					' batch.
					FluidMgr.aLogDB.aDB.UpdateDT(dt)

					UtilServiceMessage.DebugPOPLog(aRecipient & " message Inserted")
				Else
					If Not aRecipient = "" Then UtilServiceMessage.DebugPOPLog(aRecipient & " discarded.")
				End If
			Next
		Catch aEx As Exception
			UtilServiceMessage.DebugPOPLog("LogMgr:DumpDB:" & aEx.Message)
		End Try

	End Sub

#End Region

#Region "Message CRUD Operation"

	''' <summary>
	''' Logs and returns False on any failure, including a MailMessage with no To address. The first
	''' To address is used as both sender and recipient. The body is set as HTML with a generated
	''' plain-text part, and Return-Path and Received headers for that address are put in front of
	''' the MIME text.
	''' </summary>
	Public Function AddMessage(ByVal userid As String, ByVal aMailMessage As System.Net.Mail.MailMessage) As Boolean
		Dim aMessage As CDO.Message = New CDO.Message
		Dim aMimeStr As String
		'Parse MailMessage to POPMessage
		Try
			UtilServiceMessage.DebugPOPLog("PopMgr:AddMessage:Start Debuging")
			UtilServiceMessage.DebugPOPLog("PopMgr:AddMessage:aMailMessage.To.ToString:" & aMailMessage.To.ToString())
			aMessage.From = aMailMessage.To(0).Address
			aMessage.To = aMailMessage.To(0).Address
			UtilServiceMessage.DebugPOPLog("PopMgr:AddMessage:aMailMessage.Subject:" & aMailMessage.Subject)
			aMessage.Subject = aMailMessage.Subject
			UtilServiceMessage.DebugPOPLog("PopMgr:AddMessage:aMailMessage.Body:" & aMailMessage.Body)
			aMessage.HTMLBody = aMailMessage.Body
			aMessage.AutoGenerateTextBody = True
			aMessage.MimeFormatted = True
			aMimeStr = "Return-Path: <" & aMailMessage.To(0).Address & "> " & vbCrLf & "Received: from localhost for <" & aMailMessage.To(0).Address & "> " & vbCrLf + aMessage.GetStream.ReadText()
			UtilServiceMessage.DebugPOPLog("PopMgr:AddMessage:mimetext:" & aMimeStr)
			dt = FluidMgr.aLogDB.aDB.GetDTAll("fl_pop_msg")
			dr = dt.NewRow
			dr("mimemessage") = aMimeStr
			' mimesize is the string length in characters, not the encoded byte count.
			dr("mimesize") = aMimeStr.Length
			dr("userid") = userid
			dt.Rows.Add(dr)
			FluidMgr.aLogDB.aDB.UpdateDT(dt)

		Catch ex As Exception
			UtilServiceMessage.ErrPOPLog("PopMgr:AddMessage():" & ex.Message)
			Return False
		End Try
		Return True
	End Function

	Public Function GetMessageList(ByVal userid As String) As Collection
		Dim aMessageList As Collection
		' Single quotes in userid are doubled so the value stays inside the SQL string literal.
		Dim sql As String = "SELECT * FROM fl_pop_msg WHERE userid = '" & Replace(userid, "'", "''") & "'"
		aMessageList = New Collection
		Try
			dt = FluidMgr.aLogDB.aDB.GetDT(sql)
			UtilServiceMessage.DebugPOPLog("PopMgr:GetMessageList():" & CStr(dt.Rows.Count))
			For i As Integer = 0 To dt.Rows.Count - 1
				dr = dt.Rows(i)
				aPOPMessage = New POPMessage
				PopulatePOPMessage()
				aMessageList.Add(aPOPMessage)
			Next
		Catch ex As Exception
			UtilServiceMessage.ErrPOPLog("PopMgr:GetMessageList():" & ex.Message)
		End Try
		Return aMessageList
	End Function

	''' <summary>
	''' Returns "" both when no row matches and when the query or the row conversion fails, so
	''' callers cannot tell those cases from an empty message.
	''' </summary>
	Public Function GetMessage(ByVal oid As Integer) As String
		Dim sql As String = "SELECT * FROM fl_pop_msg WHERE oid = " & CStr(oid)
		Try
			dt = FluidMgr.aLogDB.aDB.GetDT(sql)
			UtilServiceMessage.DebugPOPLog("PopMgr:GetMessage():" & CStr(dt.Rows.Count))
			If dt.Rows.Count > 0 Then
				dr = dt.Rows(0)
				aPOPMessage = New POPMessage
				PopulatePOPMessage()
			Else
				Return ""
			End If
		Catch ex As Exception
			UtilServiceMessage.ErrPOPLog("PopMgr:GetMessage():" & ex.Message)
			Return ""
		End Try
		Return aPOPMessage.MimeMessage
	End Function

	Public Sub DeleteMessage(ByVal oid As Integer)
		Dim sql As String = "Delete FROM fl_pop_msg WHERE oid = " & CStr(oid)
		Try
			FluidMgr.aLogDB.aDB.ExecSQL(sql)
		Catch ex As Exception
			UtilServiceMessage.ErrPOPLog("PopMgr:DeleteMessage():" & ex.Message)
		End Try
	End Sub

	''' <summary>
	''' Copies the current dr into the current aPOPMessage, so callers must set both first. A DBNull
	''' in any of the three columns throws.
	''' </summary>
	Private Sub PopulatePOPMessage()

		aPOPMessage.Oid = CLng(dr("oid"))
		aPOPMessage.MimeMessage = CStr(dr("mimemessage"))
		aPOPMessage.Size = CLng(dr("mimesize"))
	End Sub
#End Region
End Class
