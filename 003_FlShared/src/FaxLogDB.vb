Imports System.Data
Imports QuaroRel.UtilCommon
Imports QuaroRel

Public Class FaxLogDB

    Inherits GenericDB

    ''' <summary>
    ''' These fields are scratch state shared by the methods below: each query replaces aDT, and
    ''' aRow is the loop variable of every row loop, so their contents last only until the next call
    ''' on this instance.
    ''' </summary>
    Private aSQL As String
    Private aDT As DataTable
    Private aRow As DataRow
    ''' <summary>
    ''' Received faxes are logged in one table and sent faxes in another; the inDir values rcv and
    ''' send choose between them.
    ''' </summary>
    Private aFaxInTable As String = "fl_infax"
    Private aFaxOutTable As String = "fl_outfax"

    Sub New()
        MyBase.SetConnStr(UtilElleVia.FaxLogDBConnStr, "System.Data.OleDb")

    End Sub


    ''' <summary>
    ''' Returns received-fax rows logged between the two dates, newest first. Users whose role is
    ''' Normal see only the faxes whose recipient XML holds their own email; any other role sees
    ''' every received fax in the range.
    ''' </summary>
    Public Function GetFaxIn(ByVal inStartDate As DateTime, ByVal inEndDate As DateTime, ByVal inUserRow As DataRow) As DataTable
        ' The oid condition gives the WHERE clause a starting term, so the generated search
        ' conditions can be appended after it.
        Dim tSQL As String = "SELECT * FROM " & aFaxInTable & " WHERE oid > -1 "
        Dim tSort, tWhere As String
        tWhere = ""


        tSort = " ORDER BY logdate desc"

        Dim searches As New Collection
        Dim tAccessLogDateTime As String = "AccessDateTime"
        Dim aSearch As New Search("logdate", "DateStart", inStartDate, tAccessLogDateTime)
        searches.Add(aSearch)
        aSearch = New Search("logdate", "DateEnd", inEndDate, tAccessLogDateTime)

        searches.Add(aSearch)

        'separate boxes for users
        If inUserRow("userrole") = "Normal" Then
            ' The email is wrapped in rc tags so that it matches a whole recipient entry and not
            ' part of a longer address.
            aSearch = New Search("recipientsxml", "LIKE", "<rc>" & Trim(CStr(inUserRow("email"))) & "</rc>", "String")
            searches.Add(aSearch)
        End If


        tWhere = GenSQL(searches, "AND")

        aDT = GetDT(tSQL & tWhere & tSort)

        Return aDT
    End Function

    ''' <summary>
    ''' Works like GetFaxIn for sent faxes, with an extra filter on status. Normal users see only
    ''' the faxes whose sender email equals their own trimmed email.
    ''' </summary>
    Public Function GetFaxOut(ByVal inStartDate As DateTime, ByVal inEndDate As DateTime, ByVal inUserRow As DataRow, ByVal inStatus As String) As DataTable
        Dim tSQL As String = "SELECT * FROM " & aFaxOutTable & " WHERE oid > -1 " & " AND status = " & Quoted(inStatus) & " "
        Dim tSort, tWhere As String
        tWhere = ""


        tSort = " ORDER BY logdate desc"

        Dim searches As New Collection
        Dim tAccessLogDateTime As String = "AccessDateTime"
        Dim aSearch As New Search("logdate", "DateStart", inStartDate, tAccessLogDateTime)
        searches.Add(aSearch)
        aSearch = New Search("logdate", "DateEnd", inEndDate, tAccessLogDateTime)

        searches.Add(aSearch)

        'separate boxes for users
        If inUserRow("userrole") = "Normal" Then
            aSearch = New Search("senderemail", "=", Trim(CStr(inUserRow("email"))), "String")
            searches.Add(aSearch)
        End If


        tWhere = GenSQL(searches, "AND")

        aDT = GetDT(tSQL & tWhere & tSort)

        Return aDT
    End Function

    'only digits, signs, quotes, commas and spaces may be pasted into an oid list
    Private Shared Function IsOIDList(ByVal inListStr As String) As Boolean
        ' The empty string also matches, so callers test for it first. A list such as 12, 15, 20
        ' passes, while text containing letters, semicolons or brackets is rejected before the
        ' list is pasted into SQL.
        Return System.Text.RegularExpressions.Regex.IsMatch(inListStr, "^[0-9,\s'\-]*$")
    End Function

    ''' <summary>
    ''' Deletes the listed rows of the received (rcv) or sent (send) table, together with the fax
    ''' files those rows point to.
    ''' </summary>
    Public Sub DeleteLogs(ByVal inListStr As String, ByVal inDir As String)

        Dim listFilePathName As String
        If Not inListStr = "" AndAlso IsOIDList(inListStr) Then


            Dim tTable As String = ""
            Select Case inDir
                Case "rcv"
                    tTable = aFaxInTable
                Case "send"
                    tTable = aFaxOutTable
            End Select


            ' File paths are read before the rows are deleted, because afterwards nothing would
            ' point to the files.
            aSQL = "SELECT filepath FROM " & tTable & " WHERE oid IN (" & inListStr & ") "
            aDT = GetDT(aSQL)

            'list for filepaths
            Dim listOfFilePathName As New List(Of String)
            For Each aRow In aDT.Rows
                listOfFilePathName.Add(FixNull(aRow("filepath")))
            Next


            DeleteList(tTable, "oid", inListStr, "")

            For Each listFilePathName In listOfFilePathName

                'delete for each fax id
                If Not listFilePathName = "" Then

                    'delete file 
                    'if file is pdf, delete tif too
                    If System.IO.Path.GetExtension(listFilePathName).ToLower() = ".pdf" Then
                        If System.IO.File.Exists(listFilePathName) Then
                            System.IO.File.Delete(listFilePathName)
                        End If

                        ' For example, deleting a.pdf also removes a.tif, the image that ConvPDF
                        ' builds the PDF from.
                        listFilePathName = UtilProc.ChangeExt(listFilePathName, "tif") 'change pdf to tif then delete
                        If System.IO.File.Exists(listFilePathName) Then
                            System.IO.File.Delete(listFilePathName)
                        End If

                    Else
                        If System.IO.File.Exists(listFilePathName) Then
                            System.IO.File.Delete(listFilePathName)
                        End If
                    End If
                End If
            Next
        End If

    End Sub

    'convert tif to pdf for each listed fax
    Public Sub ConvPDF(ByVal inListStr As String, ByVal inDir As String)

        Dim listFilePathName As String

        Dim tTable As String = ""
        Select Case inDir
            Case "rcv"
                tTable = aFaxInTable
            Case "send"
                tTable = aFaxOutTable
        End Select


        If Not inListStr = "" AndAlso IsOIDList(inListStr) Then

            aSQL = "SELECT filepath FROM " & tTable & " WHERE oid IN (" & inListStr & ") "
            aDT = GetDT(aSQL)

            'list for filepaths
            Dim listOfFilePathName As New List(Of String)
            For Each aRow In aDT.Rows
                listOfFilePathName.Add(FixNull(aRow("filepath")))
            Next

            ' A pdf path is switched to its tif, and ConvertTif2PDFAuto switches it back to pdf,
            ' so the existing PDF is regenerated from its tif. Any other path, such as a tif, gets
            ' a PDF written beside it. The conversion status is discarded.
            For Each listFilePathName In listOfFilePathName

                If Not listFilePathName = "" Then

                    'if file is pdf, rebuild it from its tif
                    If System.IO.Path.GetExtension(listFilePathName).ToLower() = ".pdf" Then
                        listFilePathName = UtilProc.ChangeExt(listFilePathName, "tif")
                        Dim status As String
                        status = ""
                        ConvertMgr.ConvertTif2PDFAuto(listFilePathName, status)
                    Else
                        Dim status As String
                        status = ""
                        ConvertMgr.ConvertTif2PDFAuto(listFilePathName, status)
                    End If

                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Builds a comma-separated list of at most inNumRow oids whose log date is up to inEndDateTime
    ''' and whose status equals inStatus, in the form DeleteLogs takes. For example, matching oids
    ''' 3, 7 and 9 with inNumRow 2 give 3,7, and no match gives an empty string.
    ''' </summary>
    Public Function GetExpFaxesOIDStr(ByVal inEndDateTime As DateTime, ByVal inDir As String, ByVal inStatus As String, ByVal inNumRow As Integer) As String
        Dim aNum As Integer
        Dim tAccessLogDateTime As String
        Dim aSearch As Search
        Dim searches As Collection
        Dim tWhere, tSort, tSqlForList As String
        Dim tSQL As String
        Dim lDirTableName As String = ""
        Dim lReturnStr As String = ""


        Select Case inDir

            Case "rcv"
                lDirTableName = aFaxInTable
            Case "send"
                lDirTableName = aFaxOutTable

        End Select

        tSQL = "SELECT oid FROM " & lDirTableName & " WHERE oid > -1 " & " AND status = " & Quoted(inStatus) & " "
        tWhere = ""
        ' No ORDER BY is added, so the database decides which rows fill the batch.
        tSort = ""
        searches = New Collection
        tAccessLogDateTime = "AccessDateTime"
        aSearch = New Search("logdate", "DateEnd", inEndDateTime, tAccessLogDateTime)
        searches.Add(aSearch)
        tWhere = GenSQL(searches, "AND")
        tSqlForList = tSQL & tWhere & tSort
        aDT = GetDT(tSqlForList)
        aNum = 0
        For Each aRow In aDT.Rows
            lReturnStr = lReturnStr & aRow("oid") & ","
            aNum = aNum + 1
            ' The limit is checked only after an oid is added, so an inNumRow of zero or less
            ' still yields one oid.
            If aNum >= inNumRow Then
                Exit For
            End If
        Next

        If lReturnStr.Length > 0 Then
            ' Drops the trailing comma that the loop leaves.
            lReturnStr = Left(lReturnStr, lReturnStr.Length - 1)
        End If


        Return lReturnStr

    End Function

    'ITERATIVELY delete files
    'in this method loops program for deleting files
    'one page worth of files are taken to delete one by one then points back to if statement 
    Public Sub DeleteLogs(ByVal inEndDateTime As DateTime, ByVal inDir As String, ByVal inStatus As String)

        ' The loop ends only when a pass finds no oids, so each batch must actually leave the
        ' table; otherwise the same oids would be fetched again.
        Dim tStillEligible As Boolean = True
        Dim tDelList As String = ""
        While tStillEligible

            'get first 50 oids
            tDelList = GetExpFaxesOIDStr(inEndDateTime, inDir, inStatus, 50)
            If Trim(tDelList).Length > 0 Then
                DeleteLogs(tDelList, inDir)
            Else
                tStillEligible = False
            End If

        End While

    End Sub

    'returns 0 on success, 1 when there is no fax recipient
    Public Function SendFax(ByVal inSetting As Hashtable _
        , ByVal inNosStr As String _
        , ByVal inContactsStr As String _
        , ByVal inAttList As List(Of System.Net.Mail.Attachment)) As Integer

        Dim tSucess As String = ""

        Dim aSmtp As New System.Net.Mail.SmtpClient
        Dim aConfigDB As New ConfigDB

        Dim lContactTable As String = "fl_contact"
        Dim lContactLinkTable As String = "fl_contactlink"

        'totaly list of faxrecipients with each one element is faxno, lastname etc
        Dim lFaxRecipList As New List(Of Hashtable)
        Dim lTempHash As Hashtable        'element

        Dim tCurrentAttachment As System.Net.Mail.Attachment    'attachment object

        ' Each semicolon-separated piece becomes a recipient holding only a fax number. Empty
        ' pieces, such as the one after a trailing semicolon, also become recipients, with an
        ' empty number.
        If Not inNosStr.Equals("") Then
            Dim tNosArr = Split(inNosStr, ";")
            Dim tNo As String
            For Each tNo In tNosArr
                lTempHash = New Hashtable
                lTempHash("faxno") = tNo
                lFaxRecipList.Add(lTempHash)
            Next
        End If

        If Not inContactsStr.Equals("") Then

            'first get list of contact oids from looking up group and no group
            Dim tGroupList As New List(Of String)
            Dim tContactList As New List(Of String)
            Dim tGroupDT As DataTable

            ' inContactsStr is an oid list for the contact table. Rows flagged isgroup are groups,
            ' and rows whose flag is false or empty are single contacts.
            aDT = aConfigDB.GetKeyListDT(lContactTable, "oid", inContactsStr, "", "")

            For Each aRow In aDT.Rows

                If FixNull(aRow("isgroup")) <> "" Then
                    If CBool(aRow("isgroup")) = True Then
                        tGroupList.Add(aRow("oid").ToString)
                    Else
                        tContactList.Add(aRow("oid").ToString)
                    End If
                Else
                    tContactList.Add(aRow("oid").ToString)
                End If

            Next


            ' Group members are found through the link table and added without duplicates. The
            ' contact table is then queried again for the whole list, which replaces aDT; with no
            ' groups, aDT still holds the first lookup.
            If tGroupList.Count > 0 Then

                'get link table to get list of 
                tGroupDT = aConfigDB.GetKeyListDT(lContactLinkTable, "contactgroupoid", UtilCommon.ConvListToStr(tGroupList), "", "")

                Dim tLinkContactOID As String

                For Each aRow In tGroupDT.Rows
                    tLinkContactOID = aRow("contactoid").ToString
                    If Not tContactList.Contains(tLinkContactOID) Then
                        tContactList.Add(tLinkContactOID)
                    End If
                Next

                'also, update the tel no lists

                'lookup new tel no list
                aDT = aConfigDB.GetKeyListDT(lContactTable, "oid", UtilCommon.ConvListToStr(tContactList), "", "")

            End If

            'get contact's info
            For Each aRow In aDT.Rows

                ' Rows without a fax number are skipped.
                If Not FixNull(aRow("faxno")) = "" Then
                    lTempHash = New Hashtable
                    lTempHash("faxno") = FixNull(aRow("faxno"))
                    lTempHash("firstname") = FixNull(aRow("firstname"))
                    lTempHash("lastname") = FixNull(aRow("lastname"))
                    lTempHash("company") = FixNull(aRow("company"))
                    lTempHash("department") = FixNull(aRow("department"))
                    lFaxRecipList.Add(lTempHash)
                End If


            Next

        End If

        ' All recipients go in one mail addressed to fax at the configured domain. The fax numbers
        ' travel in the cmd.ffd attachment, beside the caller's attachments, not in the address.
        If lFaxRecipList.Count > 0 Then

            'now send commands
            Dim aMsg As New System.Net.Mail.MailMessage

            aMsg.From = New System.Net.Mail.MailAddress(inSetting("senderemail"))
            aMsg.To.Add("fax" & "@" & inSetting("domain"))
            aMsg.Subject = inSetting("subject")
            aMsg.Body = inSetting("body")

            aSmtp.Host = inSetting("host")
            aSmtp.Port = CInt(inSetting("port"))


            Dim tAttachement As System.Net.Mail.Attachment

            For Each tAttachement In inAttList
                aMsg.Attachments.Add(tAttachement)
            Next

            'for cmd.ffd
            aMsg.Attachments.Add(New System.Net.Mail.Attachment(WriteCmdStream(lFaxRecipList, inSetting), "cmd.ffd"))


            ' The Finally block disposes the message, its attachments, the caller's attachments
            ' and the client whether or not Send throws. An exception from Send still reaches the
            ' caller, so 0 means the mail was handed to the SMTP host without error.
            Try
                aSmtp.Send(aMsg)
            Finally
                For Each tCurrentAttachment In aMsg.Attachments
                    tCurrentAttachment.Dispose()
                Next

                aMsg.Dispose()

                For Each tCurrentAttachment In inAttList
                    tCurrentAttachment.Dispose()
                Next
                aSmtp.Dispose()
            End Try

            Return 0 'always successful
        Else
            Return 1
        End If

    End Function

    'writes the stream to await fax recipient list and fixed settings to 
    'ellevia background server
    Function WriteCmdStream(ByVal inToFaxList As List(Of Hashtable), ByVal inSetting As Hashtable) As IO.MemoryStream
        ' Builds XML with an ellevia root holding two parts: recipients, with one faxrecipient
        ' element of CDATA fields per recipient, and settings, with the schedule.
        Dim aMS As New IO.MemoryStream
        Dim aWriter As New System.Xml.XmlTextWriter(aMS, System.Text.Encoding.UTF8)
        aWriter.WriteStartDocument()
        aWriter.WriteComment("ElleVia info XML file")

        'frame
        'ellevia 
        '   recipients
        '   schedule

        aWriter.WriteStartElement("ellevia") 'fluid info
        aWriter.WriteStartElement("recipients")

        Dim aFaxRecipHash As Hashtable
        For Each aFaxRecipHash In inToFaxList

            aWriter.WriteStartElement("faxrecipient")

            aWriter.WriteStartElement("faxno", "")
            aWriter.WriteCData(aFaxRecipHash("faxno"))
            aWriter.WriteEndElement()

            aWriter.WriteStartElement("firstname", "")
            aWriter.WriteCData(aFaxRecipHash("firstname"))
            aWriter.WriteEndElement()

            aWriter.WriteStartElement("lastname", "")
            aWriter.WriteCData(aFaxRecipHash("lastname"))
            aWriter.WriteEndElement()

            aWriter.WriteStartElement("company", "")
            aWriter.WriteCData(aFaxRecipHash("company"))
            aWriter.WriteEndElement()

            aWriter.WriteStartElement("department", "")
            aWriter.WriteCData(aFaxRecipHash("department"))
            aWriter.WriteEndElement()

            aWriter.WriteEndElement()

        Next

        aWriter.WriteEndElement()


        aWriter.WriteStartElement("settings")

        aWriter.WriteStartElement("schedule", "")
        aWriter.WriteCData(inSetting("schedule"))
        aWriter.WriteEndElement()

        ' WriteEndDocument closes the settings and ellevia elements that are still open.
        aWriter.WriteEndDocument()
        aWriter.Flush()
        ' The writer is left unclosed because closing it would close the stream; rewinding lets
        ' the attachment read the stream from its start.
        aMS.Position = 0
        Return aMS
    End Function

End Class
