Imports System.Xml
Imports System.Text.RegularExpressions
Imports System.IO
Imports QuaroRel
Imports FlShared
Imports anmar.SharpMimeTools
Imports ElleViaAtt
Imports CDO
Imports ADODB

''' <summary>
''' Turns an incoming email into outgoing faxes and queues notification emails through SendMailDB.
''' The fields below are reused on every call rather than rebuilt, so one instance carries state
''' from one message to the next.
''' </summary>
Public Class LogMgr

    Private aConfigDB As New ConfigDB
    Private aDT As DataTable
    Private aRow As DataRow
    ''' <summary>
    ''' aMsg supplies the sender, subject and attachments, and aCDOMsg supplies the decoded
    ''' recipient headers and plain text body. Both are replaced at the start of each ProcessEmail
    ''' call.
    ''' </summary>
    Private aMsg As SharpMessage
    Private aCDOMsg As CDO.Message
    Private aSendMailDB As New SendMailDB
    ''' <summary>
    ''' aPrintComplete and aPrintedFileName are the loop flag and result of IntPrint. IntPrint
    ''' resets both on entry.
    ''' </summary>
    Private aPrintComplete As Boolean
    Private aPrintedFileName As String = ""
    ''' <summary>
    ''' Number of seconds IntPrint waits for a printed file before giving up and returning an empty
    ''' string.
    ''' </summary>
    Private aPrintTimeout As Integer = 60

    ''' <summary>
    ''' Writes the whole raw message into the stream of a new CDO message. Flushing and closing that
    ''' stream loads the headers and body into newMessage, so To, CC, BCC and TextBody can be read
    ''' afterwards.
    ''' </summary>
    Private Function GetCDOMessage(ByVal aMailStream As MemoryStream) As CDO.Message
        Dim newMessage As New CDO.Message
        Dim stmm As ADODB.Stream = newMessage.GetStream()
        stmm.Type = StreamTypeEnum.adTypeText
        stmm.WriteText(GetString(aMailStream), StreamWriteEnum.adWriteChar)
        stmm.Flush()
        stmm.Close()
        Return newMessage
    End Function

    ''' <summary>
    ''' Rewinds to position 0 before reading, so the text is complete even if an earlier reader left
    ''' the stream at its end. Disposing the StreamReader also closes aMailStream, so this must be
    ''' the last read of that stream.
    ''' </summary>
    Private Function GetString(ByVal memStream As MemoryStream) As String
        memStream.Position = 0
        Using sr As StreamReader = New StreamReader(memStream)
            Return sr.ReadToEnd
        End Using
    End Function

    ''' <summary>
    ''' Prints inSourceFile and returns the path of the file that appears in the internal print
    ''' folder, or an empty string if nothing appears within aPrintTimeout seconds. Type 0 sends the
    ''' file to the "FF Int" printer. Type 1 runs PrintHTML.exe with the same printer name. Any
    ''' other type starts no print, so the call just waits for the timeout.
    ''' </summary>
    Public Function IntPrint(ByVal inSourceFile As String, ByVal inType As Integer) As String

        Dim startTime As DateTime = Now
        ' Cleared before printing so that a result left by an earlier call is never returned.
        aPrintedFileName = ""
        aPrintComplete = False

        Select Case inType
            Case 0
                UtilProc.PrintTo(inSourceFile, "FF Int")
            Case 1
                Dim printCmd As String = ""
                ' Builds the argument line: the quoted source file, the print folder with a
                ' trailing backslash, the printer name, PrintHTMLFilePath and 30, each quoted as
                ' the code shows.
                printCmd = """" & inSourceFile & """ """ & UtilElleVia.GetIntPrintPath & "\"" ""FF Int"" """ & PrintHTMLFilePath & """ 30"
                UtilProc.RunShell(AppDomain.CurrentDomain.BaseDirectory & "PrintHTML.exe", "", printCmd)
        End Select

        ' Polls every 100 ms. The loop ends only when a file is found or the timeout passes.
        While Not aPrintComplete

            Threading.Thread.Sleep(100)

            Dim curTime As DateTime = DateAndTime.Now
            Dim diffTime As TimeSpan = curTime.Subtract(startTime)

            ' For example, with the default of 60, the loop stops once 60 or more seconds have
            ' passed since startTime, leaving aPrintedFileName empty.
            If diffTime.TotalSeconds < aPrintTimeout Then

                If aPrintedFileName = "" Then
                    Dim aFileInfo As FileInfo = UtilProc.GetLatestFile(UtilElleVia.GetIntPrintPath)
                    If Not aFileInfo Is Nothing Then

                        ' The newest file in the print folder counts as this job's output only if
                        ' it was written after the call began. This keeps an older print from
                        ' being picked up, but any file written there after startTime is accepted.
                        If aFileInfo.LastWriteTime > startTime Then
                            aPrintedFileName = aFileInfo.FullName
                            aPrintComplete = True
                            Threading.Thread.Sleep(2000) 'Added to give time for file to be completely written before other threads process it.
                        End If
                    End If
                End If
            Else
                ' Timeout reached: ending the loop here makes the method return an empty string,
                ' which callers treat as a conversion timeout.
                aPrintComplete = True
            End If

        End While

        Return aPrintedFileName

    End Function

    ''' <summary>
    ''' Fax pipeline for one message. It validates the sender, the recipient domain and the
    ''' attachments, decides on a cover page, reads an optional command file for more recipients and
    ''' a schedule, and combines the usable attachments into one temporary TIFF. It then builds,
    ''' sends and logs one fax per recipient. Each rejection logs the reason, queues an email from
    ''' the admin address back to the sender, and returns.
    ''' </summary>
    Public Sub ProcessEmail(ByVal aMailStream As MemoryStream)

        Dim myProcedure As String = "LogMgr:ProcessEmail: "
        Dim errSubject As String = "Error from ElleVia"
        Dim aAllButCoverOption As String
        Dim aCoverPageFileName As String
        Dim aCoverpageFilePath As String
        Dim aCoverpageContents As String
        Dim hasAtt As Boolean = False
        Dim hasCmd As Boolean = False
        Dim hasFailedAtt As Boolean = False
        Dim attErrMsg As String = "The following are the invalid attachments" & vbCrLf & vbCrLf
        Dim needCoverpage As Boolean = False
        Dim aHasValidFaxDomain As Boolean
        Dim aRecipients As String
        Dim aRecipientsColl As Collection
        Dim aTempFolder As String
        Dim aTimeStamp As String
        Dim aProcessDB As ProcessDB
        Dim aFaxNo As String
        Dim aRecipientHT As Hashtable
        Dim aRecipientList As List(Of Hashtable)
        Dim aUserRow As DataRow
        Dim aName As String
        Dim aExt As String
        Dim aValue As Object
        Dim aHTMLString As String
        Dim aHTMLTempFile As String
        Dim aTifTempFile As String
        Dim aConvHTMLFile As String
        Dim aConvRTFFile As String
        Dim aSchedTime As String
        Dim aFinalFile As String
        Dim aSubject As String
        Dim aFaxID As Integer
        Dim aFaxComServer As DataTech.FaxManNet.Fax
        Dim aFaxRow As DataRow
        Dim aFaxDT As DataTable
        Dim aFaxLogDB As FaxLogDB
        Dim aSenderCompany As String
        Dim aSchedule As Date
        Dim aCountTotal As Integer
        Dim aSenderHT As Hashtable
        Dim aCoverpageComment As String
        Dim absValue As Integer
        Dim aPort As Integer
        Dim aTifPages As Integer
        Try
            'Extract email address for checking
            aRecipientHT = New Hashtable
            aRecipientList = New List(Of Hashtable)

            ' The SharpMessage must be built before GetCDOMessage, because GetString closes
            ' aMailStream when it finishes reading.
            aMsg = New SharpMessage(aMailStream, SharpDecodeOptions.AllowAttachments Or SharpDecodeOptions.AllowHtml Or SharpDecodeOptions.DecodeTnef Or SharpDecodeOptions.NamedAttachments)  'For file attachment
            aCDOMsg = GetCDOMessage(aMailStream) 'For actual decoding of body

            'Extract sender email to check if user is a valid fax user
            If Trim(aMsg.FromAddress) = "" Then
                'Log: No sender email
                UtilProc.WriteLog(myProcedure & "From email - empty", PreFaxOutFilePath, "")
                Return
            End If
            UtilProc.WriteLog(myProcedure & "From email - " & aMsg.FromAddress, PreFaxOutFilePath, "")
            ' The sender must match a local user by email. That user row later supplies the sender
            ' name, company, fax number, department, phone numbers, cover page and port.
            aUserRow = aConfigDB.GetLocalUserFromEmail(aMsg.FromAddress)
            If aUserRow Is Nothing Then
                'Log invalid user
                UtilProc.WriteLog(myProcedure & "Invalid User - " & aMsg.FromAddress, PreFaxOutFilePath, "")
                QueueEmail("", "send", AdminEmail, AdminName, aMsg.FromAddress, errSubject, "You are an invalid user.", "")
                Return
            End If


            'Extract recipient email to get link
            aRow = aConfigDB.GetFirstRow("fl_smtp_domain")
            If aRow Is Nothing Then
                'Log: "No Domain"
                UtilProc.WriteLog(myProcedure & "No fax domain found in fl_smtp_domain", PreFaxOutFilePath, "")
                QueueEmail("", "send", AdminEmail, AdminName, aMsg.FromAddress, errSubject, "Fax domain not configured.", "")
                Return
            End If

            ' The To, CC and BCC headers are reduced to bare addresses. The commas between headers
            ' become semicolons, so the list splits on one character and ends with an empty entry
            ' from the trailing ";".
            aRecipients = GetRecipients(aCDOMsg.To, aCDOMsg.CC, aCDOMsg.BCC)
            aRecipients = Replace(aRecipients, ",", ";")
            UtilProc.WriteLog(myProcedure & "Recipients - " & aRecipients, PreFaxOutFilePath, "")


            ' Entries are trimmed and collected once each, keyed by their own text, so an address
            ' listed in both To and CC becomes a single recipient.
            aRecipientsColl = RemoveDuplicatesIfAny(aRecipients.Split(";"c), True)
            aHasValidFaxDomain = False

            For Each aRecip As String In aRecipientsColl
                aFaxNo = UtilCommon.GetStrAfter(aRecip, "@").Trim
                ' Entries with nothing after "@", such as the empty trailing entry, are skipped
                ' without logging.
                If Not aFaxNo = "" Then
                    If aFaxNo = UtilCommon.FixNull(aRow("domainname")) Then
                        aName = UtilCommon.GetStrBefore(aRecip, "@").Trim

                        ' A local part that passes IsValidPhoneNo becomes a recipient with only a
                        ' "faxno" key. The local part "fax" adds no recipient and writes no log,
                        ' so recipients can come entirely from a command file.
                        If UtilCommon.IsValidPhoneNo(aName) Then
                            aRecipientHT = New Hashtable
                            aRecipientHT.Add("faxno", aName)
                            aRecipientList.Add(aRecipientHT)
                        ElseIf Not aName = "fax" Then
                            UtilProc.WriteLog(myProcedure & "Failed phone no - " & aRecip, PreFaxOutFilePath, "")
                        End If
                        ' Set for any address in the fax domain, even one whose local part is
                        ' rejected. The domain check therefore passes whenever at least one
                        ' address uses the fax domain.
                        aHasValidFaxDomain = True
                    Else
                        UtilProc.WriteLog(myProcedure & "Failed fax domain - " & aRecip, PreFaxOutFilePath, "")
                    End If
                End If
            Next

            If Not aHasValidFaxDomain Then
                'Log "Invalid Fax Domain"
                UtilProc.WriteLog(myProcedure & "Invalid fax domain", PreFaxOutFilePath, "")
                QueueEmail("", "send", AdminEmail, AdminName, aMsg.FromAddress, errSubject, "Invalid fax domain.", "")
                Return
            End If



            'Check attachments for invalid file types
            hasCmd = False 'Check for cmd
            hasAtt = False 'Check for other valid file types
            hasFailedAtt = False 'Check for blocked file types
            attErrMsg = "The following are the invalid attachments" & vbCrLf & vbCrLf
            Dim aAttHT As New Hashtable
            ' Every attachment is sorted into one of three groups. Command files set hasCmd.
            ' Allowed types set hasAtt. Missing extensions and blocked types set hasFailedAtt and
            ' add a line to attErrMsg. The first failure does not stop the loop, so the error
            ' email lists every rejected file.
            If Not aMsg.Attachments Is Nothing Then
                For Each aSharpAtt As SharpAttachment In aMsg.Attachments
                    If UtilElleVia.IsCmdExt(aSharpAtt.Name) Then
                        hasCmd = True
                        UtilProc.WriteLog(myProcedure & "Cmd found - " & aSharpAtt.Name, PreFaxOutFilePath, "")
                    Else
                        aExt = System.IO.Path.GetExtension(aSharpAtt.Name).ToUpper
                        If aExt = "" Then
                            hasFailedAtt = True
                            attErrMsg = attErrMsg & aSharpAtt.Name & " - No file extension" & vbCrLf
                            UtilProc.WriteLog(myProcedure & "No file extension - " & aSharpAtt.Name, PreFaxOutFilePath, "")
                        ElseIf FluidMailConstants.ConversionHT.Contains(aExt) Then
                            Select Case FluidMailConstants.ConversionHT(aExt)
                                Case 0
                                    UtilProc.WriteLog(myProcedure & "Ignore - " & aSharpAtt.Name, PreFaxOutFilePath, "")

                                Case 1
                                    hasAtt = True
                                    UtilProc.WriteLog(myProcedure & "Allow - " & aSharpAtt.Name, PreFaxOutFilePath, "")
                                    aAttHT.Add(aSharpAtt.Name, aSharpAtt.Name)
                                Case 2
                                    hasFailedAtt = True
                                    attErrMsg = attErrMsg & aSharpAtt.Name & " - Blocked" & vbCrLf
                                    UtilProc.WriteLog(myProcedure & "Blocked - " & aSharpAtt.Name, PreFaxOutFilePath, "")
                            End Select
                        Else
                            ' Extensions not in ConversionHT are allowed only if IsFMDefaultExt
                            ' accepts the name. These files are not added to aAttHT, so they are
                            ' later handled by extension rather than printed.
                            If UtilElleVia.IsFMDefaultExt(aSharpAtt.Name) Then
                                hasAtt = True
                                UtilProc.WriteLog(myProcedure & "Allow default - " & aSharpAtt.Name, PreFaxOutFilePath, "")
                            Else
                                hasFailedAtt = True
                                attErrMsg = attErrMsg & aSharpAtt.Name & " - Blocked" & vbCrLf
                                UtilProc.WriteLog(myProcedure & "Blocked default - " & aSharpAtt.Name, PreFaxOutFilePath, "")
                            End If
                        End If
                    End If
                Next
            End If
            UtilProc.WriteLog(myProcedure & "hasCmd - " & hasCmd.ToString & " , hasAtt - " & hasAtt.ToString & " , hasFailedAtt - " & hasFailedAtt.ToString, PreFaxOutFilePath, "")
            ' A single failed attachment rejects the whole message, even if other attachments are
            ' valid.
            If hasFailedAtt Then
                'Send error email
                QueueEmail("", "send", AdminEmail, AdminName, aMsg.FromAddress, errSubject, attErrMsg, "")
                Return
            End If

            'Check configuration to see if should add cover page
            aRow = aConfigDB.GetFirstRow("fl_fmserver")
            ' aRow now holds the fl_fmserver row in place of the fl_smtp_domain row. The
            ' per-recipient loop reads station, banner, retry and sender settings from it, so this
            ' reassignment must come before that loop. If there is no row, coveroption stays "".
            needCoverpage = False
            aCoverPageFileName = ""
            aCoverpageFilePath = ""
            aCoverpageContents = ""
            aAllButCoverOption = ""
            If Not aRow Is Nothing Then
                aAllButCoverOption = UtilCommon.FixNull(aRow("coveroption"))
            End If

            ' With coveroption "" or "0", a cover page is added only when the body text has
            ' content. "1" always adds one and "2" never does. Any other value leaves
            ' needCoverpage False.
            Select Case aAllButCoverOption
                Case "", "0"
                    If Not UtilCommon.IsReallyEmpty(aCDOMsg.TextBody) Then
                        needCoverpage = True
                    End If
                Case "1"
                    needCoverpage = True
                Case "2"
                    needCoverpage = False
            End Select
            UtilProc.WriteLog(myProcedure & "coveroption - " & aAllButCoverOption & " , needcoverpage - " & needCoverpage.ToString, PreFaxOutFilePath, "")

            'Check configuration to get cover page, overriding by CV Assigned
            If needCoverpage Then

                ' An entry in CVAssignedDT for the user's email chooses the cover template.
                ' Without one, the default file name is used. If several entries match, the first
                ' returned is used.
                Dim aCVdr As DataRow() = CVAssignedDT.Select("email = " & UtilCommon.Quoted(aUserRow("email")))

                If aCVdr.Length > 0 Then
                    aCoverPageFileName = UtilCommon.FixNull(aCVdr(0).Item("filename"))
                Else
                    'Log cannot find CV Assigned.
                    aCoverPageFileName = FluidMailConstants.CVDefaultFileName
                End If

                aCoverpageFilePath = UtilElleVia.GetCoverpagePath & aCoverPageFileName

                If Not File.Exists(aCoverpageFilePath) Then
                    UtilProc.WriteLog(myProcedure & "Coverpage template missing - " & aCoverPageFileName, PreFaxOutFilePath, "")
                    QueueEmail("", "send", AdminEmail, AdminName, aMsg.FromAddress, errSubject, "The template for the cover page is missing - " & aCoverPageFileName, "")
                    Return
                End If

                Dim errMsg As String = ""
                'Read file content into memory 
                aCoverpageContents = UtilProc.GetFileContents(aCoverpageFilePath, errMsg)

                ' A non-empty errMsg from GetFileContents is treated as a read failure, and the
                ' message is rejected.
                If Not errMsg = "" Then
                    UtilProc.WriteLog(myProcedure & "Error reading coverpage " & aCoverpageFilePath & " - " & errMsg, PreFaxOutFilePath, "")
                    QueueEmail("", "send", AdminEmail, AdminName, aMsg.FromAddress, errSubject, "Error reading the cover page " & aCoverPageFileName & " - " & errMsg, "")
                    Return
                End If
            End If

            ' A fax needs at least a cover page or one allowed attachment. Ignored attachments
            ' alone do not count.
            If Not needCoverpage And Not hasAtt Then
                UtilProc.WriteLog(myProcedure & "No fax content", PreFaxOutFilePath, PreFaxOutFilePath)
                QueueEmail("", "send", AdminEmail, AdminName, aMsg.FromAddress, errSubject, "There is no content in the outgoing fax.", "")
                Return
            End If

            'Generate a unique file name common for all files for each recipient
            aTimeStamp = UtilCommon.GenUniqueTimeStamp()

            ' Two messages that get the same stamp would share a temp folder and file names. The
            ' repeat count is appended to prevent this: the first message keeps the stamp, the
            ' next gets "_1", then "_2". Meeting a new stamp resets the count to 0.
            If aTimeStamp = CurTimeStamp Then
                CurTimeStampCount += 1
                aTimeStamp = aTimeStamp & "_" & CurTimeStampCount.ToString
            Else
                CurTimeStamp = aTimeStamp
                CurTimeStampCount = 0
            End If

            ' Every file for this message goes in a folder named after the stamp, so names such as
            ' 1.PDF or <stamp>_att.tif do not collide with those of other messages.
            aTempFolder = UtilElleVia.GetFaxSendTempPath & aTimeStamp & "\"
            UtilProc.WriteLog(myProcedure & "Tempfolder - " & aTempFolder, PreFaxOutFilePath, "")
            UtilProc.CreateFolder(aTempFolder)
            aSchedTime = ""

            ' Command files are read only after the attachment checks pass. Their recipients are
            ' added to those taken from the address list.
            If hasCmd Then
                If Not aMsg.Attachments Is Nothing Then
                    For Each aSharpAtt As SharpAttachment In aMsg.Attachments
                        If UtilElleVia.IsCmdExt(aSharpAtt.Name) Then
                            ' Only the file name part is kept, so the file is saved directly
                            ' inside the temp folder under the name it is loaded from.
                            aSharpAtt.Name = System.IO.Path.GetFileName(aSharpAtt.Name)
                            aSharpAtt.Save(aTempFolder, True)
                            Dim xmlDoc As New XmlDocument()
                            ' With no resolver set, the document loads without fetching any
                            ' external DTDs or entities it refers to.
                            xmlDoc.XmlResolver = Nothing
                            xmlDoc.Load(aTempFolder & aSharpAtt.Name)
                            ' Each faxrecipient node must have faxno, firstname, lastname, company
                            ' and department children. A missing child makes the indexer return
                            ' Nothing, and the resulting exception ends processing in the outer
                            ' Catch. Numbers that fail IsValidPhoneNo are skipped without logging.
                            Dim xmlNodeList As XmlNodeList = xmlDoc.SelectNodes("/ellevia/recipients/faxrecipient")
                            For Each aNode As XmlNode In xmlNodeList
                                If UtilCommon.IsValidPhoneNo(aNode("faxno").InnerText.Trim) Then
                                    aRecipientHT = New Hashtable
                                    aRecipientHT.Add("faxno", aNode("faxno").InnerText.Trim)
                                    aRecipientHT.Add("firstname", aNode("firstname").InnerText.Trim)
                                    aRecipientHT.Add("lastname", aNode("lastname").InnerText.Trim)
                                    aRecipientHT.Add("company", aNode("company").InnerText.Trim)
                                    aRecipientHT.Add("department", aNode("department").InnerText.Trim)
                                    aRecipientList.Add(aRecipientHT)
                                End If
                            Next

                            ' Every settings node overwrites aSchedTime, so the schedule in the
                            ' last node of the last command file wins.
                            xmlNodeList = xmlDoc.SelectNodes("/ellevia/settings")

                            For Each aNode As XmlNode In xmlNodeList
                                aSchedTime = aNode("schedule").InnerText.Trim
                            Next
                        End If
                    Next
                End If
            End If

            ' Counts recipients from both the address list and any command files.
            If aRecipientList.Count = 0 Then
                'Log No recipients
                UtilProc.WriteLog(myProcedure & "No fax recipients", PreFaxOutFilePath, "")
                QueueEmail("", "send", AdminEmail, AdminName, aMsg.FromAddress, errSubject, "There are no valid fax recipients in the outgoing fax.", "")
                Return
            End If

            ' One combined TIFF of all attachments is built once and then reused for every
            ' recipient.
            aTifTempFile = aTempFolder & aTimeStamp & "_att.tif"

            If Not aMsg.Attachments Is Nothing Then
                aProcessDB = New ProcessDB
                absValue = 0
                ' absValue numbers the attachments that are kept, so files are saved as 1, 2, 3
                ' plus their uppercase extension. For example, "Report.docx" becomes "1.DOCX".
                ' This removes any problem characters from the original name, which is kept in
                ' strname for lookups and messages.
                For Each aSharpAtt As SharpAttachment In aMsg.Attachments
                    aExt = System.IO.Path.GetExtension(aSharpAtt.Name).ToUpper
                    ' Command files and the types set to ignore (action 0) stay out of the fax.
                    If Not UtilElleVia.IsCmdExt(aSharpAtt.Name) AndAlso Not (FluidMailConstants.ConversionHT.Contains(aExt) AndAlso CInt(FluidMailConstants.ConversionHT(aExt)) = 0) Then
                        Dim strname As String = aSharpAtt.Name
                        absValue = absValue + 1
                        aSharpAtt.Name = absValue.ToString & aExt
                        aSharpAtt.Save(aTempFolder, True)

                        ' Types allowed through ConversionHT are printed with IntPrint type 0. The
                        ' printed file's path is then passed to fx.ImportFiles with the shared
                        ' attachment TIFF.
                        If aAttHT.Contains(strname) Then
                            aValue = IntPrint(aTempFolder & aSharpAtt.Name, 0)
                            If aValue = "" Then
                                UtilProc.WriteLog(myProcedure & "Conversion Timeout", PreFaxOutFilePath, "")
                                QueueEmail("", "send", AdminEmail, AdminName, aMsg.FromAddress, errSubject, "Conversion timeout for file - " & strname & ".", "")
                                Return
                            Else
                                fx.ImportFiles(aValue, aTifTempFile, 0)
                            End If
                        Else
                            ' Attachments allowed by the default list are routed by extension.
                            ' HTML is either printed through PrintHTML.exe (HtmlConvert 1) or
                            ' turned into a PDF by ConvertMgr (HtmlConvert 0). Every other type
                            ' goes straight to fx.ImportFiles.
                            Select Case aExt
                                Case ".HTM", ".HTML"
                                    Select Case FluidMailConstants.HtmlConvert
                                        Case 1
                                            aValue = IntPrint(aTempFolder & aSharpAtt.Name, 1)
                                            If aValue = "" Then
                                                UtilProc.WriteLog(myProcedure & "Conversion Timeout", PreFaxOutFilePath, "")
                                                QueueEmail("", "send", AdminEmail, AdminName, aMsg.FromAddress, errSubject, "Conversion timeout for file - " & strname & ".", "")
                                                Return
                                            Else
                                                fx.ImportFiles(aValue, aTifTempFile, 0)
                                            End If
                                        Case 0
                                            ' The HTML source is read as text and rendered to
                                            ' "<name>.pdf" next to the saved file, and the PDF is
                                            ' what gets imported.
                                            Dim aTextStream As Object = New IO.StreamReader(aTempFolder & aSharpAtt.Name)
                                            Dim aHTM As String = aTextStream.ReadToEnd
                                            aTextStream.Close()
                                            Dim aConvertedFileName As String = aTempFolder & aSharpAtt.Name & ".pdf"
                                            ConvertMgr.ConvertHtml2PDF(aHTM, aConvertedFileName)
                                            fx.ImportFiles(aConvertedFileName, aTifTempFile, 0)

                                    End Select

                                Case Else
                                    fx.ImportFiles(aTempFolder & aSharpAtt.Name, aTifTempFile, 0)

                            End Select
                        End If
                    End If
                Next

            End If

            ' aCountTotal numbers the recipients so each one gets its own final file.
            aCountTotal = 0
            aFinalFile = ""

            For Each aRecipientHT In aRecipientList

                ' A new fax object for each recipient, so no number, name, company or cover
                ' settings carry over from the previous recipient.
                aFaxComServer = New DataTech.FaxManNet.Fax
                aSenderHT = New Hashtable

                ' Server-wide defaults come from the fl_fmserver row. A blank retries or
                ' retryinterval value becomes 0. aSenderHT keeps the values that are written to
                ' the log row after sending.
                If Not aRow Is Nothing Then

                    aFaxComServer.StationID = UtilCommon.FixNull(aRow("faxid"))

                    ' enablebanner is used directly as a Boolean, so a banner is set only when the
                    ' column is true.
                    If aRow("enablebanner") Then
                        aFaxComServer.Banner = UtilCommon.FixNull(aRow("bannerformat"))
                    Else
                        aFaxComServer.Banner = ""
                    End If

                    If UtilCommon.FixNull(aRow("retries")) = "" Then
                        aFaxComServer.Retries = 0
                    Else
                        aFaxComServer.Retries = aRow("retries")
                    End If

                    If UtilCommon.FixNull(aRow("retryinterval")) = "" Then
                        aFaxComServer.RetryInterval = 0
                    Else
                        aFaxComServer.RetryInterval = aRow("retryinterval")
                    End If

                    aFaxComServer.SenderCompany = UtilCommon.FixNull(aRow("companyname"))
                    aFaxComServer.SenderFax = UtilCommon.FixNull(aRow("faxno"))
                    aSenderHT.Add("SenderCompany", UtilCommon.FixNull(aRow("companyname")))

                Else

                    aFaxComServer.StationID = ""
                    aFaxComServer.Banner = ""
                    aFaxComServer.Retries = 0
                    aFaxComServer.SenderCompany = ""
                    aFaxComServer.SenderFax = ""
                    aSenderHT.Add("SenderCompany", "")

                End If

                ' The sender's address travels with the fax in UserData, wrapped in a senderemail
                ' element.
                aFaxComServer.UserData = "<senderemail>" & aMsg.FromAddress & "</senderemail>"
                aSenderHT.Add("SenderEmail", aMsg.FromAddress)

                ' Non-empty user values override the server defaults for sender name, company and
                ' fax number. aSenderName is reused to hold the user's fax number.
                If Not aUserRow Is Nothing Then

                    Dim aSenderName As String = ""
                    aSenderName = Trim(UtilCommon.FixNull(aUserRow("username")))
                    If Not aSenderName = "" Then
                        aFaxComServer.SenderName = aSenderName
                    End If
                    aSenderHT.Add("SenderName", aSenderName)

                    aSenderCompany = Trim(UtilCommon.FixNull(aUserRow("company")))
                    If Not aSenderCompany = "" Then
                        aFaxComServer.SenderCompany = aSenderCompany
                        aSenderHT("SenderCompany") = aSenderCompany
                    End If

                    aSenderName = Trim(UtilCommon.FixNull(aUserRow("faxno")))
                    If Not aSenderName = "" Then
                        aFaxComServer.SenderFax = aSenderName
                    End If

                    'Get assigned port for the email
                    Dim aPortHT As Hashtable = SendLineHT.Item(aUserRow("email"))
                    ' SendLineHT maps a user's email to a table of ports, and only the first value
                    ' enumerated is used. Hashtable enumeration order is not defined, so when a
                    ' user has several ports, which one is chosen is not fixed.
                    If Not aPortHT Is Nothing Then
                        If aPortHT.Count > 0 Then
                            Dim i As Integer = 0
                            For Each aPort In aPortHT.Values
                                If i = 0 Then
                                    aFaxComServer.Port = aPort
                                    UtilProc.WriteLog(myProcedure & "Port set to - " & aPort, PreFaxOutFilePath, "")
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If

                ' Reshapes the number for dialling. For example, with intlremove "65", intlprefix
                ' "001" and dialprefix "9", "+6512345678" becomes "6512345678", then "12345678",
                ' then "912345678". "+4412345678" becomes "0014412345678" and then
                ' "90014412345678". Numbers without "+" only get the dial prefix.
                aFaxNo = aRecipientHT.Item("faxno")

                If aFaxNo.StartsWith("+") Then
                    aFaxNo = Right(aFaxNo, aFaxNo.Length - 1)

                    If Not DialHT.Item("intlremove") = "" Then
                        If aFaxNo.StartsWith(DialHT.Item("intlremove")) Then
                            aFaxNo = Right(aFaxNo, aFaxNo.Length - DialHT.Item("intlremove").Length)
                        ElseIf Not DialHT.Item("intlprefix") = "" Then
                            aFaxNo = DialHT.Item("intlprefix") & aFaxNo
                        End If
                    ElseIf Not DialHT.Item("intlprefix") = "" Then
                        aFaxNo = DialHT.Item("intlprefix") & aFaxNo
                    End If

                End If
                If Not DialHT.Item("dialprefix") = "" Then
                    aFaxNo = DialHT.Item("dialprefix") & aFaxNo
                End If

                aFaxComServer.FaxNumber = aFaxNo
                UtilProc.WriteLog(myProcedure & "Orig fax no - " & aRecipientHT.Item("faxno"), PreFaxOutFilePath, "")
                UtilProc.WriteLog(myProcedure & "Modified fax no - " & aFaxNo, PreFaxOutFilePath, "")
                ' Recipients taken from email addresses have no name keys. The missing items
                ' concatenate as empty strings and trim to "". A missing company compares equal to
                ' "", so the company is looked up by fax number.
                aFaxComServer.Name = Trim(aRecipientHT.Item("firstname") & " " & aRecipientHT.Item("lastname"))
                aSenderHT.Add("RecipientName", Trim(aRecipientHT.Item("firstname") & " " & aRecipientHT.Item("lastname")))
                If Not aRecipientHT.Item("company") = "" Then
                    aFaxComServer.Company = aRecipientHT.Item("company")
                    aSenderHT.Add("RecipientCompany", aRecipientHT.Item("company"))
                Else
                    Dim aTo_Company As String = aConfigDB.GetContactCompany(aRecipientHT.Item("faxno"))
                    aFaxComServer.Company = aTo_Company
                    aSenderHT.Add("RecipientCompany", aTo_Company)
                End If

                ' The schedule must match dd/MM/yyyy HH:mm:ss exactly, for example "05/03/2024
                ' 14:30:00". A value that fails to parse is logged, and the fax gets no
                ' SendDateTime.
                If Not aSchedTime = "" Then
                    If DateTime.TryParseExact(aSchedTime, "dd/MM/yyyy HH:mm:ss", (New Globalization.CultureInfo("en-US")), Globalization.DateTimeStyles.None, aSchedule) Then
                        aFaxComServer.SendDateTime = aSchedule
                    Else
                        UtilProc.WriteLog(myProcedure & "Schedule parse fail: " & aSchedTime, PreFaxOutFilePath, "")
                    End If
                End If

                aCountTotal = aCountTotal + 1
                ' Final fax file for this recipient in the pending folder, for example
                ' "<stamp>_3.tif" for the third recipient.
                aFinalFile = UtilElleVia.GetFaxSendPendingPath & aTimeStamp & "_" & aCountTotal.ToString & ".tif"
                UtilProc.WriteLog(myProcedure & "Finalfile - " & aFinalFile, PreFaxOutFilePath, "")
                aSubject = aMsg.Subject
                aFaxComServer.Subject = aSubject
                aSenderHT.Add("Subject", aSubject)

                ' The cover page is built per recipient because its placeholders take that
                ' recipient's name, company and fax number. The body text, with CRLF changed to
                ' <br>, fills {message}.
                If needCoverpage Then

                    aCoverpageComment = aCDOMsg.TextBody
                    aCoverpageComment = Replace(aCoverpageComment, vbCrLf, "<br>")
                    aFaxComServer.Comments = aCoverpageComment

                    ' Placeholders are replaced with values already set on the fax object. For
                    ' that reason this step must come after the sender and recipient fields above
                    ' are assigned.
                    aHTMLString = aCoverpageContents
                    aHTMLString = Replace(aHTMLString, "{to_company}", aFaxComServer.Company)
                    aHTMLString = Replace(aHTMLString, "{to_name}", aFaxComServer.Name)
                    aHTMLString = Replace(aHTMLString, "{to_fax}", aFaxComServer.FaxNumber)
                    aHTMLString = Replace(aHTMLString, "{from_company}", aFaxComServer.SenderCompany)
                    aHTMLString = Replace(aHTMLString, "{from_name}", aFaxComServer.SenderName)
                    aHTMLString = Replace(aHTMLString, "{from_fax}", aFaxComServer.SenderFax)
                    aHTMLString = Replace(aHTMLString, "{subject}", aFaxComServer.Subject)
                    aHTMLString = Replace(aHTMLString, "{message}", aFaxComServer.Comments)

                    If Not aUserRow Is Nothing Then
                        aHTMLString = Replace(aHTMLString, "{from_department}", Trim(UtilCommon.FixNull(aUserRow("department"))))
                        aHTMLString = Replace(aHTMLString, "{from_tel}", Trim(UtilCommon.FixNull(aUserRow("telno"))))
                        aHTMLString = Replace(aHTMLString, "{from_mobile}", Trim(UtilCommon.FixNull(aUserRow("mobileno"))))
                    End If

                    ' {pages} is the attachment page count plus the cover's own pages. The cover
                    ' is rendered once with the placeholder still in place to count its pages,
                    ' then rendered again with the number. For example, 4 attachment pages and a
                    ' 1-page cover give {pages} = 5.
                    aTifPages = 0

                    If hasAtt Then
                        aTifPages = TiffMgr.GetTifPages(aTifTempFile)
                    End If

                    Select Case FluidMailConstants.HtmlConvert

                        Case 1

                            aConvHTMLFile = aTempFolder & aTimeStamp & "_" & aCountTotal & "_temp.htm"
                            aConvRTFFile = aTempFolder & aTimeStamp & "_" & aCountTotal & "_temp.tif"
                            aHTMLTempFile = aTempFolder & aTimeStamp & "_" & aCountTotal & ".htm"
                            UtilProc.WriteTextToFile(aHTMLString, aConvHTMLFile, False, "")
                            ' First pass: prints the cover once and adds its page count. Its
                            ' output is sent to a separate _temp.tif file, while the final file
                            ' comes from the second pass.
                            aValue = IntPrint(aConvHTMLFile, 1)
                            If aValue = "" Then
                                UtilProc.WriteLog(myProcedure & "Conversion Timeout", PreFaxOutFilePath, "")
                                QueueEmail("", "send", AdminEmail, AdminName, aMsg.FromAddress, errSubject, "Conversion timeout for file - coverpage.", "")
                                Return
                            Else
                                fx.ImportFiles(aValue, aConvRTFFile, 0)
                                aTifPages = aTifPages + TiffMgr.GetTifPages(aValue)
                            End If

                            aHTMLString = Replace(aHTMLString, "{pages}", aTifPages.ToString)
                            UtilProc.WriteTextToFile(aHTMLString, aHTMLTempFile, False, "")

                            ' Second pass: prints the cover with {pages} filled in, and its output
                            ' is imported into the final file first, so the cover comes before the
                            ' attachments.
                            aValue = IntPrint(aHTMLTempFile, 1)
                            If aValue = "" Then
                                UtilProc.WriteLog(myProcedure & "Conversion Timeout", PreFaxOutFilePath, "")
                                QueueEmail("", "send", AdminEmail, AdminName, aMsg.FromAddress, errSubject, "Conversion timeout for file - coverpage.", "")
                                Return
                            Else
                                fx.ImportFiles(aValue, aFinalFile, 0)
                            End If

                        Case 0

                            ' The same two-pass page count, using PDFs rendered by ConvertMgr
                            ' instead of printing.
                            aConvHTMLFile = aTempFolder & aTimeStamp & "_" & aCountTotal & "_temp.pdf"
                            aConvRTFFile = aTempFolder & aTimeStamp & "_" & aCountTotal & "_temp.tif"
                            aHTMLTempFile = aTempFolder & aTimeStamp & "_" & aCountTotal & ".pdf"
                            ConvertMgr.ConvertHtml2PDF(aHTMLString, aConvHTMLFile)
                            fx.ImportFiles(aConvHTMLFile, aConvRTFFile, 0)

                            aTifPages = aTifPages + TiffMgr.GetTifPages(aConvRTFFile)
                            aHTMLString = Replace(aHTMLString, "{pages}", aTifPages.ToString)
                            ConvertMgr.ConvertHtml2PDF(aHTMLString, aHTMLTempFile)
                            fx.ImportFiles(aHTMLTempFile, aFinalFile, 0)

                    End Select

                End If

                ' The combined attachments are imported into the final file after any cover page,
                ' so the cover always comes first.
                If hasAtt Then
                    UtilProc.WriteLog(myProcedure & "Import combined att", PreFaxOutFilePath, "")
                    fx.ImportFiles(aTifTempFile, aFinalFile, 0)
                End If

                ' The fax has exactly one file: the final TIFF, which holds the cover and
                ' attachments in order.
                aFaxComServer.FaxFiles.Add(aFinalFile)
                aFaxID = fx.SendFax(aFaxComServer)

                aFaxLogDB = New FaxLogDB
                ' Each sent fax adds one row to fl_outtemp, holding the ID returned by fx.SendFax,
                ' the time, the dialled number and the sender and recipient details gathered in
                ' aSenderHT.
                aFaxDT = aFaxLogDB.GetEmptyDT("fl_outtemp", "oid")
                aFaxRow = aFaxDT.NewRow

                aFaxRow.BeginEdit()

                aFaxRow.Item("fmfaxid") = aFaxID
                aFaxRow.Item("logdate") = Now
                aFaxRow.Item("faxnumber") = aFaxComServer.FaxNumber

                If aSenderHT.Contains("SenderEmail") Then
                    aFaxRow.Item("senderemail") = aSenderHT.Item("SenderEmail")
                End If
                If aSenderHT.Contains("SenderName") Then
                    aFaxRow.Item("sendername") = aSenderHT.Item("SenderName")
                End If
                If aSenderHT.Contains("SenderCompany") Then
                    aFaxRow.Item("sendercompany") = aSenderHT.Item("SenderCompany")
                End If
                If aSenderHT.Contains("RecipientName") Then
                    aFaxRow.Item("recipientname") = aSenderHT.Item("RecipientName")
                End If
                If aSenderHT.Contains("RecipientCompany") Then
                    aFaxRow.Item("recipientcompany") = aSenderHT.Item("RecipientCompany")
                End If
                If aSenderHT.Contains("Subject") Then
                    aFaxRow.Item("subject") = aSenderHT.Item("Subject")
                End If

                aFaxRow.EndEdit()
                aFaxDT.Rows.Add(aFaxRow)
                aFaxLogDB.UpdateDT(aFaxDT)
                UtilProc.WriteLog(myProcedure & "FMFaxID - " & aFaxID, PreFaxOutFilePath, "")

            Next

        Catch ex As Exception
            ' Any exception ends processing for the whole message, and recipients not yet sent are
            ' not faxed. The sender is emailed only if their user row was already found, so
            ' failures before the user lookup are just logged.
            UtilProc.WriteLog(myProcedure & UtilCommon.GetExMessage(ex), PreFaxOutFilePath, "")
            If Not aUserRow Is Nothing Then
                Try
                    ' Kept in its own Try, so a failure while queueing the email is logged and
                    ' does not escape ProcessEmail.
                    QueueEmail("", "send", AdminEmail, AdminName, aMsg.FromAddress, errSubject, "An error occurred while processing the outgoing fax - " & UtilCommon.GetExMessage(ex), "")
                Catch ex2 As Exception
                    UtilProc.WriteLog(myProcedure & UtilCommon.GetExMessage(ex2), PreFaxOutFilePath, "")
                End Try
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Wraps the details in a MailInfo and queues it through SendMailDB with the configured mail
    ''' servers. In ProcessEmail the sender is the admin address and the recipient is the original
    ''' sender.
    ''' </summary>
    Public Sub QueueEmail(ByVal inFaxIDStr As String, ByVal inDir As String, ByVal inSenderEmail As String, ByVal inSenderName As String, ByVal inRecipients As String, ByVal inSubject As String, ByVal inBody As String, ByVal inFilePath As String)
        Dim messageinfo As New MailInfo()
        With messageinfo
            .SenderEmail = inSenderEmail
            .SenderName = inSenderName
            .RecipientEmail = inRecipients
            .Subject = inSubject
            .Body = inBody

            ' An attachment is added only when a path is given, and its name is the file name part
            ' of that path.
            If Not inFilePath = "" Then
                .AttPath = inFilePath
                .AttName = System.IO.Path.GetFileName(inFilePath)
            End If

            ' Scheduled to send at once, with retry limits taken from SendMailTotalTries and
            ' SendMailRetryInterval.
            .ScheduleDate = Now
            .TotalTries = SendMailTotalTries
            .RetryInterval = SendMailRetryInterval
        End With

        aSendMailDB.QueueEmail(inFaxIDStr, inDir, messageinfo, FluidMailConstants.MailServerHT)
    End Sub

    ''' <summary>
    ''' Returns the bare addresses from To, CC and BCC in one string. Addresses within a header are
    ''' separated by ";" and headers by ",", and the result always ends with ";". An empty To with a
    ''' non-empty CC yields a leading ",", which becomes an empty entry after splitting.
    ''' </summary>
    Private Function GetRecipients(ByVal EmailTo As String, ByVal EmailCc As String, ByVal EmailBcc As String)
        Dim strRecipients As String = ""
        If EmailTo <> "" Then
            strRecipients = ExtractEmailAddresses(EmailTo)
        End If
        If EmailCc <> "" Then
            strRecipients = strRecipients & "," + ExtractEmailAddresses(EmailCc)
        End If
        If EmailBcc <> "" Then
            strRecipients = strRecipients & "," + ExtractEmailAddresses(EmailBcc)
        End If
        Return (strRecipients & ";")
    End Function

    ''' <summary>
    ''' With RemoveDuplicate True, each trimmed entry is added under itself as the key, and later
    ''' copies are skipped. With False, every entry is added without a key.
    ''' </summary>
    Private Function RemoveDuplicatesIfAny(ByVal RecipArr As String(), ByVal RemoveDuplicate As Boolean) As Collection
        Dim aRecipCollection As New Collection
        Dim chkRecipient As String
        For Each chkRecipient In RecipArr

            If RemoveDuplicate Then
                If Not aRecipCollection.Contains(chkRecipient.Trim) Then
                    aRecipCollection.Add(chkRecipient.Trim, chkRecipient.Trim)
                End If
            Else
                aRecipCollection.Add(chkRecipient.Trim)
            End If
        Next
        Return aRecipCollection

    End Function

    Private Function ExtractEmailAddresses(ByVal source As String) As String
        Dim i As Integer

        Dim listMatch As MatchCollection
        Dim listEmail() As String
        Dim strResult As String = ""

        ' The lookbehind and lookahead require an address to start and end at the text boundary,
        ' whitespace, a comma, a semicolon or an angle bracket. They do not consume those
        ' characters. The top-level domain must be 2 to 5 letters.
        listMatch = Regex.Matches(source, "(?<![^\s,;<])([+a-zA-Z0-9_\-\.]+)@([a-zA-Z0-9_\-\.]+)\.([a-zA-Z]{2,5})(?![^\s,;>])")

        ' With no matches this gives an empty array, so the loop does not run and an empty string
        ' is returned.
        ReDim listEmail(listMatch.Count - 1)

        For i = 0 To listEmail.Length - 1
            listEmail(i) = listMatch(i).Value.Replace("<", "").Replace(">", "")
            If strResult = "" Then
                strResult = listEmail(i)
            Else
                strResult = strResult & ";" & listEmail(i)
            End If
        Next

        Return strResult
    End Function

End Class
