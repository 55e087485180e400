' Loads the fax server's settings from the configuration database into shared program state: the
' fx.Server receive options, notice values, the sent and received file-handling tables, dial
' rules, per-line backup and print options, routing and send-line email maps, mail templates,
' cover pages, conversion actions and the mail server. The constructor creates the ConfigDB and
' runs InitSettings once, and InitSettings calls each builder in turn. The builders share the
' class fields aDT, aRow and aRows as scratch space. Each builder overwrites them, so no step may
' rely on a value an earlier step left there. The constructor does not call ChkNewCols.
Option Explicit On

Imports System.Collections.Generic
Imports System.String
Imports System.Data
Imports FlShared
Imports QuaroRel

Public Class FaxMgr

    ''' <summary>
    ''' Created in the constructor before InitSettings runs; every query in the class goes through
    ''' it.
    ''' </summary>
    Dim aConfigDB As ConfigDB

    ''' <summary>
    ''' Shared scratch fields; several builders use aRow directly as their For Each variable, so
    ''' after any builder returns it holds that builder's last row.
    ''' </summary>
    Dim aDT As DataTable
    Dim aRow As DataRow
    Dim aRows() As DataRow
    Dim aFMServerRow As DataRow

    ''' <summary>
    ''' Reads only the schema of fl_fmserver and adds any missing dial column as TEXT(255).
    ''' InitSettings reads these three columns by name, and a DataRow lookup of an absent column
    ''' throws, which would end InitSettings at its catch. Missing names are collected first and
    ''' then altered, so a second run finds them present and issues nothing.
    ''' </summary>
    Sub ChkNewCols()
        Dim lstColName As New List(Of String)
        lstColName.Add("dialprefix")
        lstColName.Add("intlremove")
        lstColName.Add("intlprefix")

        Dim lstNewColName As New List(Of String)

        aDT = aConfigDB.GetEmptyDT("fl_fmserver", "oid")
        For Each s As String In lstColName
            If aDT.Columns.IndexOf(s) < 0 Then lstNewColName.Add(s)
        Next

        For Each s As String In lstNewColName
            aConfigDB.ExecSQL("ALTER TABLE fl_fmserver ADD COLUMN " & s & " TEXT(255)")
        Next

    End Sub

    ''' <summary>
    ''' Fills the shared settings in a fixed order: server row, logging, line tables, routing,
    ''' templates, cover pages, conversion, HTML conversion type, then mail server. An exception at
    ''' any step skips every later step.
    ''' </summary>
    Sub InitSettings()
        Dim sStep As String = "FaxMgr:InitSettings , "
        Try
            ' Received faxes are accepted automatically and written to the pending folder.
            fx.Server.AutoReceive = True
            fx.Server.ReceivePath = UtilElleVia.GetFaxReceivePendingPath()

            aRow = aConfigDB.GetFirstRow("fl_fmserver")
            ' Without the row, every setting takes the value an empty column gives.
            If aRow Is Nothing Then
                UtilProc.WriteLog(sStep & "fl_fmserver row not found", InitFilePath, "")
                ' A new row from the table has every column DBNull, so each setting below falls
                ' into its default branch, for example file type 0 and delete False.
                aRow = aConfigDB.GetDT("SELECT * FROM fl_fmserver").NewRow()
            End If

            Dim aServerCSID As String = ""
            If Not aRow Is Nothing Then

                aServerCSID = UtilCommon.FixNull(aRow.Item("FaxID"))
                fx.Server.ReceiveID = aServerCSID
                ' The notice values are only replaced when the column has a value; otherwise they
                ' keep whatever they held before this call.
                If Not IsDBNull(aRow.Item("noticereceived")) Then
                    NoticeReceived = CInt(aRow.Item("noticereceived"))
                End If
                If Not IsDBNull(aRow.Item("noticesentsuccess")) Then
                    NoticeSentSuccess = CInt(aRow.Item("noticesentsuccess"))
                End If
                If Not IsDBNull(aRow.Item("noticesentfailure")) Then
                    NoticeSentFailure = CInt(aRow.Item("noticesentfailure"))
                End If
                ' SentHT pairs each outcome (ok, fail) with a file type, a file name, the decoder
                ' built from that name, a delete flag and a delete delay.
                SentHT = New Hashtable
                If Not IsDBNull(aRow.Item("sentokfiletype")) Then
                    SentHT.Item("sentokfiletype") = aRow.Item("sentokfiletype")
                Else
                    SentHT.Item("sentokfiletype") = 0
                End If
                SentHT.Item("sentokfilename") = UtilCommon.FixNull(aRow.Item("sentokfilename"))
                SentHT.Item("sentokfndecoder") = UtilDataTransform.GetFileNameDecoder( _
                                         UtilCommon.FixNull(SentHT.Item("sentokfilename")))
                If Not IsDBNull(aRow.Item("sentokdel")) Then
                    SentHT.Item("sentokdel") = aRow.Item("sentokdel")
                Else
                    SentHT.Item("sentokdel") = False
                End If

                ' The delete flag is forced off whenever the delay is TimeSpan.MaxValue. For
                ' example, "0_0_0" or an empty field turns deletion off even when sentokdel is
                ' True, while "1_2_30" keeps it with a delay of one day, two hours and thirty
                ' minutes.
                SentHT.Item("sentokdeltimespan") = GetDelTimeSpan(UtilCommon.FixNull(aRow.Item("sentokdelinfo")))
                If CType(SentHT.Item("sentokdeltimespan"), TimeSpan) = TimeSpan.MaxValue Then
                    SentHT.Item("sentokdel") = False
                End If
                If Not IsDBNull(aRow.Item("sentfailfiletype")) Then
                    SentHT.Item("sentfailfiletype") = aRow.Item("sentfailfiletype")
                Else
                    SentHT.Item("sentfailfiletype") = 0
                End If
                SentHT.Item("sentfailfilename") = UtilCommon.FixNull(aRow.Item("sentfailfilename"))

                SentHT.Item("sentfailfndecoder") = UtilDataTransform.GetFileNameDecoder( _
                                                        UtilCommon.FixNull(SentHT.Item("sentfailfilename")))
                If Not IsDBNull(aRow.Item("sentfaildel")) Then
                    SentHT.Item("sentfaildel") = aRow.Item("sentfaildel")
                Else
                    SentHT.Item("sentfaildel") = False
                End If

                SentHT.Item("sentfaildeltimespan") = GetDelTimeSpan(UtilCommon.FixNull(aRow.Item( _
                                                      "sentfaildelinfo")))
                If CType(SentHT.Item("sentfaildeltimespan"), TimeSpan) = TimeSpan.MaxValue Then
                    SentHT.Item("sentfaildel") = False
                End If

                ' RcvHT follows the same pattern as SentHT, but only for successful receives.
                RcvHT = New Hashtable
                If Not IsDBNull(aRow.Item("rcvokfiletype")) Then
                    RcvHT.Item("rcvokfiletype") = aRow.Item("rcvokfiletype")
                Else
                    RcvHT.Item("rcvokfiletype") = 0
                End If
                RcvHT.Item("rcvokfilename") = UtilCommon.FixNull(aRow.Item("rcvokfilename"))
                RcvHT.Item("rcvokfndecoder") = UtilDataTransform.GetFileNameDecoder( _
                             UtilCommon.FixNull(RcvHT.Item("rcvokfilename")))

                If Not IsDBNull(aRow.Item("rcvokdel")) Then
                    RcvHT.Item("rcvokdel") = aRow.Item("rcvokdel")
                Else
                    RcvHT.Item("rcvokdel") = False
                End If

                RcvHT.Item("rcvokdeltimespan") = GetDelTimeSpan( _
                     UtilCommon.FixNull(aRow.Item("rcvokdelinfo")))
                If CType(RcvHT.Item("rcvokdeltimespan"), TimeSpan) _
                   = TimeSpan.MaxValue Then
                    RcvHT.Item("rcvokdel") = False
                End If

                ' DialHT holds the three dial strings, which depend on the columns that ChkNewCols
                ' adds.
                DialHT = New Hashtable
                DialHT.Item("dialprefix") = UtilCommon.FixNull(aRow.Item("dialprefix"))
                DialHT.Item("intlremove") = UtilCommon.FixNull(aRow.Item("intlremove"))
                DialHT.Item("intlprefix") = UtilCommon.FixNull(aRow.Item("intlprefix"))

            End If

            UtilProc.WriteLog(sStep & "Server CSID - " & aServerCSID, InitFilePath, "")
            UtilProc.WriteLog(sStep & "NoticeReceived - " & NoticeReceived.ToString(), _
                     InitFilePath, "")
            UtilProc.WriteLog(sStep & "NoticeSentSuccess - " & NoticeSentSuccess.ToString(), _
                     InitFilePath, "")
            UtilProc.WriteLog(sStep & "NoticeSentFailure - " & NoticeSentFailure.ToString(), _
                     InitFilePath, "")

            UtilProc.WriteLog(sStep & "SentOkFileType - " & SentHT.Item("sentokfiletype").ToString(), _
                     InitFilePath, "")
            UtilProc.WriteLog(sStep & "SentOkFileName - " & SentHT.Item("sentokfilename"), _
                     InitFilePath, "")
            UtilProc.WriteLog(sStep & "SentOkDel - " & SentHT.Item("sentokdel").ToString(), _
                     InitFilePath, "")
            UtilProc.WriteLog(sStep & "SentOkDelInfo - " & SentHT.Item("sentokdeltimespan").ToString(), _
                     InitFilePath, "")
            UtilProc.WriteLog(sStep & "SentFailFileType - " & SentHT.Item("sentfailfiletype").ToString(), _
                     InitFilePath, "")
            UtilProc.WriteLog(sStep & "SentFailFileName - " & SentHT.Item("sentfailfilename"), _
                     InitFilePath, "")
            UtilProc.WriteLog(sStep & "SentFailDel - " & SentHT.Item("sentfaildel").ToString(), _
                     InitFilePath, "")
            UtilProc.WriteLog(sStep & "SentFailDelInfo - " & SentHT.Item("sentfaildeltimespan").ToString(), _
                     InitFilePath, "")

            UtilProc.WriteLog(sStep & "RcvOkFileType - " & RcvHT.Item("rcvokfiletype").ToString(), _
                     InitFilePath, "")
            UtilProc.WriteLog(sStep & "RcvOkFileName - " & RcvHT.Item("rcvokfilename"), InitFilePath, "")
            UtilProc.WriteLog(sStep & "RcvOkDel - " & RcvHT.Item("rcvokdel").ToString(), _
                     InitFilePath, "")
            UtilProc.WriteLog(sStep & "RcvOkDelInfo - " & RcvHT.Item("rcvokdeltimespan").ToString(), _
                     InitFilePath, "")

            UtilProc.WriteLog(sStep & "DialPrefix - " & DialHT.Item("dialprefix").ToString(), _
                     InitFilePath, "")
            UtilProc.WriteLog(sStep & "IntlRemove - " & DialHT.Item("intlremove").ToString(), _
                     InitFilePath, "")
            UtilProc.WriteLog(sStep & "IntlPrefix - " & DialHT.Item("intlprefix").ToString(), _
                     InitFilePath, "")

            ' Builds two separate tables keyed by modem port, one for the receive columns and one
            ' for the send columns.
            AllLineReceiveHT = GetAllLineHT("rcv")
            AllLineSendHT = GetAllLineHT("send")

            ' These builders each reassign aDT and aRow, so aRow is read again from fl_htmlconvert
            ' before it is used below.
            RoutingAllHT = GetRoutingAllHT()
            RoutingNotHT = GetRoutingNotHT()
            RoutingLineHT = GetRoutingLineHT()
            RoutingRemoteIDHT = GetRoutingRemoteIDHT()
            SendLineHT = GetSendLineEmailHT()
            TemplateHT = GetTemplateHT()
            CVAssignedDT = aConfigDB.GetCoverpageDT
            CVDefaultFileName = GetCVDefaultFileName()

            ConversionHT = GetConversionHT()
            aRow = aConfigDB.GetFirstRow("fl_htmlconvert")
            ' HtmlConvert keeps its previous value when the table has no row or the column is
            ' null.
            If Not aRow Is Nothing Then
                If Not IsDBNull(aRow.Item("converttype")) Then
                    HtmlConvert = CInt(aRow.Item("converttype"))
                End If
            End If
            UtilProc.WriteLog(sStep & "HtmlConvert - " & HtmlConvert.ToString, _
                        InitFilePath, "")

            'get admin email
            aRow = aConfigDB.GetFirstRow("fl_mailserver")
            ' The mail server table is built locally and published only at the end. Without a row
            ' it holds just an empty "server" entry.
            Dim ht As New Hashtable
            If Not aRow Is Nothing Then
                ht.Item("server") = UtilCommon.FixNull(aRow.Item("server"))
                ht.Item("port") = aRow.Item("port")
                ht.Item("userid") = UtilCommon.FixNull(aRow.Item("userid"))
                ht.Item("pwd") = UtilCommon.FixNull(aRow.Item("pwd"))
                ht.Item("enable_ssl") = aRow.Item("enable_ssl")
                UtilProc.WriteLog(sStep & "Mailserver - " & ht.Item("server") & ":" & ht.Item("port"), _
                         InitFilePath, "")
                Dim sEmail As String = UtilCommon.FixNull(aRow.Item("fr_email"))
                Dim sName As String = UtilCommon.FixNull(aRow.Item("fr_name"))
                ' AdminEmail and AdminName are only overwritten by non-empty values, so earlier
                ' defaults survive blank columns.
                If sEmail <> "" Then AdminEmail = sEmail
                If sName <> "" Then AdminName = sName
                UtilProc.WriteLog(sStep & "Default Sender Email / Name - " & AdminEmail & "/" & _
                         AdminName, _
                         InitFilePath, "")

            Else
                ht.Item("server") = ""
                UtilProc.WriteLog(sStep & "fl_mailserver row not found", _
                         InitFilePath, "")
            End If
            MailServerHT = ht

        Catch ex As Exception
            ' Errors are logged rather than rethrown, so construction still succeeds. Settings
            ' assigned before the failure keep their new values, and later ones keep their old
            ' values.
            UtilProc.WriteLog(sStep & "FATAL ERROR:" & ex.Message, _
                                    InitFilePath, "")
        End Try
    End Sub
    Public Sub New()
        aConfigDB = New ConfigDB
        InitSettings()
    End Sub

    ''' <summary>
    ''' The blank test uses the trimmed address, but the untrimmed value is stored as both key and
    ''' value. So " a@x " and "a@x" become two entries, while exact repeats are kept once. The same
    ''' table passed in is changed and returned.
    ''' </summary>
    Function AddRoutedEmail(ByVal inRow As DataRow, _
                            ByVal inEmailList As Hashtable) As Hashtable
        Dim email As String = Strings.Trim(UtilCommon.FixNull(inRow.Item("email")))
        If email <> "" Then
            If Not inEmailList.Contains(inRow.Item("email")) Then
                inEmailList.Add(inRow.Item("email"), inRow.Item("email"))
            End If
        End If
        Return inEmailList
    End Function
    ''' <summary>
    ''' inDir selects which column names are read; "rcv" and "send" are the only handled values.
    ''' Each pair is stored under its column name, so readers use those same names as keys.
    ''' </summary>
    Sub GetLineDirInfo(ByVal inLineRow As DataRow, _
                       ByVal inLineHT As Hashtable, _
                       ByVal inDir As String)
        Dim sStep As String = "FaxMgr:GetLineDirInfo , "
        Dim sPath As String = ""
        Dim bBackup As Boolean = False

        Dim bMaxRetText As String = ""
        Dim sMaxRetPath As String = ""
        Select Case inDir
            Case "rcv"
                bMaxRetText = "backupreceive"
                sMaxRetPath = "backupreceivepath"
            Case "send"
                bMaxRetText = "backupsend"
                sMaxRetPath = "backupsendpath"
        End Select
        sPath = UtilCommon.FixNull(inLineRow.Item(sMaxRetPath))
        ' CBool on a DBNull flag throws, which ends InitSettings at its catch.
        bBackup = CBool(inLineRow.Item(bMaxRetText))
        UtilProc.WriteLog(sStep & "Line - " & inLineRow.Item("line") & " , Port - " & inLineRow.Item("port") & _
                                    " , dir - " & inDir & " , backup - " & bBackup.ToString & _
                                    " , path - " & sPath, _
                                    InitFilePath, "")
        ' Backup is turned off when the folder does not exist. The check runs only here, at load
        ' time.
        If bBackup = True And Not sPath = "" Then
            Dim downloadDirInfo As New System.IO.DirectoryInfo(sPath)
            If downloadDirInfo.Exists = True Then
            Else
                bBackup = False
                UtilProc.WriteLog(sStep & "Backup path does not exist, no backup", _
                    InitFilePath, "")
            End If
        End If
        inLineHT.Add(bMaxRetText, bBackup)
        inLineHT.Add(sMaxRetPath, sPath)

        Dim sPrinter As String = ""
        Dim bPrint As Boolean = False

        Dim bPrintText As String = ""
        Dim sPrintPath As String = ""
        Select Case inDir
            Case "rcv"
                bPrintText = "printreceive"
                sPrintPath = "printreceiveprinter"
            Case "send"
                bPrintText = "printsend"
                sPrintPath = "printsendprinter"
        End Select
        sPrinter = UtilCommon.FixNull(inLineRow.Item(sPrintPath))
        bPrint = CBool(inLineRow.Item(bPrintText))
        UtilProc.WriteLog(sStep & "Line - " & inLineRow.Item("line") & " , Port - " & inLineRow.Item("port") & _
                                    " , dir - " & inDir & " , print - " & bPrint.ToString & _
                                    " , printer - " & sPrinter, _
                                    InitFilePath, "")
        If bPrint = True And Not sPrinter = "" Then
            bPrint = True

        End If
        ' The print flag is stored as read, together with the printer name.
        inLineHT.Add(bPrintText, bPrint)
        inLineHT.Add(sPrintPath, sPrinter)

    End Sub
    ''' <summary>
    ''' Returns one table per modem row, keyed by the port as an Integer. Each holds "line" plus the
    ''' four backup and print entries for inDir. Two rows with the same port make Hashtable.Add
    ''' throw.
    ''' </summary>
    Function GetAllLineHT(ByVal inDir As String) As Hashtable
        Dim lineHT As New Hashtable
        aDT = aConfigDB.GetDTSort("fl_modem", "line")

        For Each aRow In aDT.Rows
            Dim aHT As New Hashtable
            aHT.Add("line", aRow.Item("line"))

            GetLineDirInfo(aRow, aHT, inDir)

            lineHT.Add(CInt(aRow.Item("port")), aHT)

        Next

        Return lineHT
    End Function
    ''' <summary>
    ''' Builds the set of addresses that receive every fax, keyed and valued by the address.
    ''' </summary>
    Function GetRoutingAllHT() As Hashtable
        Dim ht As New Hashtable

        aDT = aConfigDB.GetRoutingDT("fl_routingall")

        For Each aRow In aDT.Rows
            ht = AddRoutedEmail(aRow, ht)

        Next

        UtilProc.WriteLog("FaxMgr:GetRoutingAllHT , " + UtilCommon.ConvHTToStr(ht, False), _
                 InitFilePath, "")
        Return ht
    End Function

    ''' <summary>
    ''' Same shape as GetRoutingAllHT, built from fl_routingnot.
    ''' </summary>
    Function GetRoutingNotHT() As Hashtable
        Dim ht As New Hashtable

        aDT = aConfigDB.GetRoutingDT("fl_routingnot")
        For Each aRow In aDT.Rows
            ht = AddRoutedEmail(aRow, ht)
        Next
        UtilProc.WriteLog("FaxMgr:GetRoutingNotHT , " + UtilCommon.ConvHTToStr(ht, False), _
                 InitFilePath, "")
        Return ht
    End Function

    ''' <summary>
    ''' Reads all routing rows once, then for each distinct remote ID filters them in memory. The ID
    ''' is quoted because the column is text. An ID whose rows have only blank emails still appears,
    ''' with an empty set.
    ''' </summary>
    Function GetRoutingRemoteIDHT() As Hashtable
        Dim dtRouteAll = aConfigDB.GetRoutingDT("fl_routingremoteid")
        Dim ht As New Hashtable
        aDT = aConfigDB.GetDT("SELECT DISTINCT remoteid FROM fl_routingremoteid")
        For Each aRow In aDT.Rows
            Dim emailHT As New Hashtable
            'Note: remoteid is a text field
            aRows = dtRouteAll.Select("remoteid = " + UtilCommon.Quoted(CStr(aRow.Item("remoteid"))))
            For Each aRow2 In aRows
                emailHT = AddRoutedEmail(aRow2, emailHT)
            Next
            UtilProc.WriteLog("FaxMgr:GetRoutingRemoteIDHT , " & "RemoteID: " & _
                     aRow.Item("remoteid") & " - " & _
                     UtilCommon.ConvHTToStr(emailHT, False), _
                     InitFilePath, "")
            ht.Add(aRow.Item("remoteid"), emailHT)
        Next
        Return ht
    End Function

    ''' <summary>
    ''' Keyed by port like GetAllLineHT. Each value holds "line" and an "emails" set of the routing
    ''' rows whose line matches that modem's line.
    ''' </summary>
    Function GetRoutingLineHT() As Hashtable
        Dim dtRoute = aConfigDB.GetRoutingDT("fl_routingline")
        Dim ht As New Hashtable
        aDT = aConfigDB.GetDTSort("fl_modem", "line")
        Dim aHT2 As Hashtable
        For Each aRow In aDT.Rows
            aHT2 = New Hashtable
            Dim emailHT As New Hashtable
            aHT2.Add("line", aRow.Item("line"))
            aRows = dtRoute.Select("line = " & aRow.Item("line"))
            For Each aRow2 In aRows
                emailHT = AddRoutedEmail(aRow2, emailHT)
            Next
            aHT2.Add("emails", emailHT)
            UtilProc.WriteLog("FaxMgr:GetRoutingLineHT , " & "Line: " & _
                     aRow.Item("line") & " , Port: " & _
                     aRow.Item("port") & " - " & UtilCommon.ConvHTToStr(emailHT, False), _
                    InitFilePath, "")

            ht.Add(CInt(aRow.Item("port")), aHT2)
        Next

        Return ht
    End Function

    Function GetSendLineEmailHT() As Hashtable
        ' key is email, value is a hashtable of ports
        Dim sendLineDT As DataTable = aConfigDB.GetSendLineDT

        ' First pass collects each distinct non-blank trimmed address once, in table order.
        Dim emailList As New List(Of String)
        For Each aRow In sendLineDT.Rows
            Dim email As String = Strings.Trim(UtilCommon.FixNull(aRow.Item("email")))
            If email.Length > 0 Then
                If Not emailList.Contains(email) Then
                    emailList.Add(email)
                End If
            End If
        Next

        Dim fmModemDT = aConfigDB.GetDTSort("fl_modem", "line")
        Dim iPort As Integer
        Dim ht As New Hashtable
        For Each s As String In emailList
            Dim portHT As New Hashtable, iLine As Integer
            aRows = sendLineDT.Select("email = " + UtilCommon.Quoted(s))
            For Each lineRow As DataRow In aRows
                iLine = CInt(lineRow.Item("line"))

                Dim modemRows() As DataRow = fmModemDT.Select("line = " & CStr(iLine))
                If modemRows.Length > 0 Then
                    iPort = CInt(modemRows(0).Item("port"))
                    If Not portHT.Contains(iPort) Then
                        portHT.Add(iPort, iPort)
                    End If
                End If
            Next
            UtilProc.WriteLog("FaxMgr:GetSendLineEmailHT , " + "Email: " + s + _
                     " , Ports: " + UtilCommon.ConvHTToStr(portHT, False), _
                     InitFilePath, "")
            ht.Add(s, portHT)
        Next

        If emailList.Count = 0 Then
            UtilProc.WriteLog("FaxMgr:GetSendLineEmailHT , None", InitFilePath, "")
        End If
        Return ht

    End Function


    ''' <summary>
    ''' Loads three template files. The first line becomes the subject and the rest the body. A read
    ''' error is logged and leaves that subject or body empty. The mail template tables are also
    ''' assigned here as a side effect.
    ''' </summary>
    Function GetTemplateHT() As Hashtable
        Dim sStep As Object = "FaxMgr:GetTemplateHT , "
        Dim htTemplate As New Hashtable

        Dim sErr As String = ""
        Dim sContent As String = ""
        Dim sSubject As String = ""
        Dim sFile As String = ""

        sSubject = ""
        sContent = ""

        sFile = UtilElleVia.GetTemplatePath() & "sendsuccess.txt"
        sErr = ""
        sSubject = UtilProc.GetFileContentsFirstLine(sFile, sErr)
        If sErr <> "" Then UtilProc.WriteLog(sStep & sErr, InitFilePath, "")
        sErr = ""
        sContent = UtilProc.GetFileContentsAfterFirstLine(sFile, sErr)
        If sErr <> "" Then UtilProc.WriteLog(sStep & sErr, InitFilePath, "")
        htTemplate.Item("sendsuccesssubject") = sSubject
        htTemplate.Item("sendsuccess") = sContent

        sSubject = ""
        sContent = ""

        sFile = UtilElleVia.GetTemplatePath() & "sendfailure.txt"
        sErr = ""
        sSubject = UtilProc.GetFileContentsFirstLine(sFile, sErr)
        If sErr <> "" Then UtilProc.WriteLog(sStep & sErr, InitFilePath, "")
        sErr = ""
        sContent = UtilProc.GetFileContentsAfterFirstLine(sFile, sErr)
        If sErr <> "" Then UtilProc.WriteLog(sStep & sErr, InitFilePath, "")
        htTemplate.Item("sendfailuresubject") = sSubject
        htTemplate.Item("sendfailure") = sContent

        sSubject = ""
        sContent = ""

        sFile = UtilElleVia.GetTemplatePath() & "receive.txt"
        sErr = ""
        sSubject = UtilProc.GetFileContentsFirstLine(sFile, sErr)
        If sErr <> "" Then UtilProc.WriteLog(sStep & sErr, InitFilePath, "")
        sErr = ""
        sContent = UtilProc.GetFileContentsAfterFirstLine(sFile, sErr)
        If sErr <> "" Then UtilProc.WriteLog(sStep & sErr, InitFilePath, "")
        htTemplate.Item("receivesubject") = sSubject
        htTemplate.Item("receive") = sContent

        TemplateReceiveDT = aConfigDB.GetMailTemplate("0")
        TemplateSendSuccessDT = aConfigDB.GetMailTemplate("1")
        templateSendFailureDT = aConfigDB.GetMailTemplate("2")

        UtilProc.WriteLog(sStep & "Done", InitFilePath, "")
        Return htTemplate
    End Function

    ''' <summary>
    ''' Takes the first row marked default and falls back to "coverpage.htm" when there is none or
    ''' its file name is empty.
    ''' </summary>
    Function GetCVDefaultFileName() As String
        Dim sName As String = ""

        aDT = aConfigDB.GetDT("fl_coverpage", _
                             "isdefault = TRUE", "")
        If aDT.Rows.Count > 0 Then
            sName = UtilCommon.FixNull(aDT.Rows(0).Item("filename"))
        End If
        If sName = "" Then sName = "coverpage.htm"
        UtilProc.WriteLog("FaxMgr:GetCVDefaultFileName - " & sName, _
                            InitFilePath, "")
        Return sName
    End Function

    Function GetConversionHT() As Hashtable
        Dim ht As New Hashtable
        aDT = aConfigDB.GetDTSort("fl_conversion", "fileext")
        For Each aRow In aDT.Rows
            ' Keys are the extension with a dot prepended, for example "pdf" becomes ".pdf". A
            ' repeated extension makes Hashtable.Add throw.
            ht.Add("." & UtilCommon.FixNull(aRow.Item("fileext")), aRow.Item("fileaction"))
        Next
        UtilProc.WriteLog("FaxMgr:GetConversionHT , " + UtilCommon.ConvHTToStr(ht, True), _
                 InitFilePath, "")
        Return ht
    End Function

    ''' <summary>
    ''' Parses "days_hours_minutes" into a TimeSpan with zero seconds. Empty input, a part count
    ''' other than three, and an all-zero result all give TimeSpan.MaxValue, which callers treat as
    ''' "do not delete".
    ''' </summary>
    Function GetDelTimeSpan(ByVal inField As String) As TimeSpan
        Dim sInfo As String = UtilCommon.FixNull(inField)
        Dim delTimespan As TimeSpan = TimeSpan.MaxValue
        Try
            If sInfo <> "" Then
                Dim sSplit() As String = Microsoft.VisualBasic.Strings.Split(sInfo, "_")
                If sSplit.Length = 3 Then
                    delTimespan = New TimeSpan(Integer.Parse(sSplit(0)), Integer.Parse(sSplit(1)), _
                                            Integer.Parse(sSplit(2)), 0)
                    If delTimespan.Days = 0 _
                           And delTimespan.Hours = 0 _
                           And delTimespan.Minutes = 0 Then
                        delTimespan = TimeSpan.MaxValue
                    End If
                End If
            End If
        Catch Ex As Exception
            ErrLog("FaxMgr:GetDelTimeSpan - Error: " & Ex.Message)
        End Try

        Return delTimespan
    End Function
End Class
