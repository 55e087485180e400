Imports ZaltaVo
Public Class ReceiveMgr
    ''' <summary>
    ''' The fields aSQL, aDT and aRow are reused and overwritten by nearly every method here.
    ''' RecordReceiveMessage therefore keeps the new row in its local aNewRow.
    ''' </summary>
    Dim aValidation As New Validation
    Dim aSQL As String
    Dim aDT As DataTable
    Dim aRow As DataRow

    ''' <summary>
    ''' Each inbox message, indexed from 1 to Count, is saved to fl_smsin as SUCCESS. Filters are
    ''' then tried in priority order, and the first one that passes creates the outgoing rows. One
    ''' Try block covers the whole loop, so an exception stops every remaining message.
    ''' </summary>
    Public Sub RecordReceiveMessage(ByVal comName As String)
        Try
            For i As Integer = 1 To FluidMgr.objSMS.Inbox.Count
                aDT = FluidMgr.aLogDB.aDB.GetDTAll("fl_smsin")
                Dim aNewRow As DataRow
                aNewRow = aDT.NewRow
                aNewRow.Item("MessageDate") = FluidMgr.objSMS.Inbox.Message(i).TimeStamp.ToString
                aNewRow.Item("IncomingNumber") = FluidMgr.objSMS.Inbox.Message(i).Phone
                aNewRow.Item("Message") = FluidMgr.objSMS.Inbox.Message(i).Text
                aNewRow.Item("ModemLine") = comName
                aNewRow.Item("Status") = "SUCCESS"
                aDT.Rows.Add(aNewRow)
                ' The row must be saved before filtering, because ProcessFilter finds it again in
                ' the database by oid.
                FluidMgr.aLogDB.aDB.UpdateDT(aDT)

                Dim filterOid As Integer
                ' The highest oid in fl_smsin is taken as the id of the row just saved.
                filterOid = GetMaxOid()
                Dim aColFilter As Collection
                aColFilter = GetFilters()

                Dim aHash As Hashtable
                For Each aHash In aColFilter
                    Dim lProcessFilterPass As Boolean
                    lProcessFilterPass = ProcessFilter(aHash, filterOid)
                    If lProcessFilterPass Then
                        'Insert Trasaction
                        Dim aArray As Array
                        ' A value of "3,7" gives two InsertTransmission calls, one with "3" and
                        ' one with "7".
                        aArray = Split(aHash.Item("TransmissionOid"), ",")
                        Dim aIndex As Integer
                        For aIndex = 0 To UBound(aArray, 1)
                            InsertTransmission(aNewRow, aHash, aArray(aIndex))
                        Next
                        ' Once a filter passes, lower-priority filters are never evaluated for
                        ' this message.
                        Exit For
                    End If
                Next

            Next


        Catch Ex As Exception
            UtilServiceMessage.ErrLog("ReceiveMgr:RecordReceiveMessage():" & Ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The filter text is appended as a raw SQL condition. For example, Filter "Status = 'SUCCESS'"
    ''' gives "... WHERE oid = 42 AND Status = 'SUCCESS'", and an empty filter matches any row with
    ''' that oid. On a match, the filter and its group names are written back onto the row.
    ''' </summary>
    Public Function ProcessFilter(ByVal aFilter As Hashtable, ByVal oid As Integer) As Boolean
        aSQL = "SELECT * FROM fl_smsin WHERE oid = " & oid
        If aFilter.Item("Filter") <> "" Then
            aSQL &= " AND " & aFilter.Item("Filter")
        End If
        aDT = FluidMgr.aLogDB.aDB.GetDT(aSQL)
        If aDT.Rows.Count > 0 Then
            aRow = aDT.Rows(0)
            aRow.BeginEdit()
            aRow.Item("FilterExpression") = aFilter.Item("Filter")
            aRow.Item("RoutedAction") = aFilter.Item("TransmissionGpName")
            aRow.EndEdit()
            FluidMgr.aLogDB.aDB.UpdateDT(aDT)
           
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Sorts the oids in descending order and reads the first row, returning 1 when the table is
    ''' empty.
    ''' </summary>
    Public Function GetMaxOid() As Integer
        aSQL = "SELECT oid FROM fl_smsin ORDER BY oid desc"
        aDT = FluidMgr.aLogDB.aDB.GetDT(aSQL)
        If aDT.Rows.Count > 0 Then
            aRow = aDT.Rows(0)
            Return CInt(aRow.Item("oid"))
        Else
            Return 1
        End If
    End Function

    ''' <summary>
    ''' Queues a PENDING reply in fl_smsout, addressed back to the sender's number at the first SMTP
    ''' domain. The Sender is the filter owner's email, or the system sender when that email is
    ''' blank. A non-numeric oid piece makes CInt throw, which is logged and skips only that row.
    ''' </summary>
    Public Sub InsertTransmission(ByVal inRow As DataRow, ByVal aFilter As Hashtable, ByVal aTransmissionOid As String)
        Try
            Dim SystemSender As String
            Dim SMTPDomain As String
            SystemSender = aValidation.GetSystemSender()

            'get first smtp domain that is default incoming variable
            SMTPDomain = GetSMTPDomain()

            aDT = FluidMgr.aLogDB.aDB.GetDTAll("fl_smsout")
            aRow = aDT.NewRow
            aRow.Item("LogDate") = Now
            ' An IncomingNumber of "6591234567" with domain D gives "6591234567@D".
            aRow.Item("Recipient") = inRow.Item("IncomingNumber") & "@" & SMTPDomain
            aRow.Item("EmailTo") = inRow.Item("IncomingNumber") & "@" & SMTPDomain
            aRow.Item("Message") = inRow.Item("Message")
            aRow.Item("Status") = "PENDING"
            If aFilter.Item("UserEmail") = "" Then
                aRow.Item("Sender") = SystemSender
            Else
                aRow.Item("Sender") = aFilter.Item("UserEmail")
            End If
            If Not UtilServiceCommon.IsStringUnicode(inRow.Item("Message").ToString) Then
                aRow.Item("Charset") = "ISO-8859"
            Else
                aRow.Item("Charset") = "UTF"
            End If
            aRow.Item("Subject") = "FLUID AUTO SMS"
            aRow.Item("Remark") = "FLUID SMS"
            aRow.Item("Retries") = 0
            aRow.Item("TransmissionOid") = CInt(aTransmissionOid)
            aRow.Item("UpdateDate") = Now
            aDT.Rows.Add(aRow)
            FluidMgr.aLogDB.aDB.UpdateDT(aDT)

        Catch Ex As Exception
            UtilServiceMessage.ErrLog("ReceiveMgr:InsertTransmission():" & Ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first listed domain. If that lookup fails, for example because an empty list
    ''' makes Item(1) throw, it logs the error and returns a fixed fallback domain.
    ''' </summary>
    Private Function GetSMTPDomain() As String
        Try
            Dim oSMTPDomainMgr As New SMTPDomainMgr
            Dim aSMTPCol As New Collection
            aSMTPCol = oSMTPDomainMgr.GetSMTPDomainList(1)
            Dim aSMTPDomain As SMTPDomain = aSMTPCol.Item(1)
            Return aSMTPDomain.DomainName
        Catch Ex As Exception
            UtilServiceMessage.ErrLog("ReceiveMgr:GetSMTPDomain():" & Ex.Message)
            Return "smtp-gateway.example"

        End Try
    End Function

  
    ''' <summary>
    ''' The join keeps only filters whose UserOid matches a user. The list is sorted by ascending
    ''' FilterPriority, which sets the order RecordReceiveMessage tries them in.
    ''' </summary>
    Public Function GetFilters() As Collection
        Dim aCol As New Collection
        aSQL = "SELECT fl_filter.*, fl_user.email FROM fl_filter, fl_user WHERE fl_filter.UserOid = fl_user.oid order by fl_filter.FilterPriority"
        aDT = FluidMgr.aFluidConfigDB.GetDT(aSQL)
        For Each aRow In aDT.Rows
            Dim aHash As New Hashtable
            aHash.Item("Filter") = aRow.Item("Filter")
            aHash.Item("TransmissionOid") = aRow.Item("TransmissionOid")
            aHash.Item("UserEmail") = aRow.Item("email")
            aHash.Item("TransmissionOid") = aRow.Item("TransmissionOid")
            aHash.Item("TransmissionGpName") = GetTransmissionGrpNameString(aRow.Item("TransmissionOid"))
            aCol.Add(aHash)
        Next
        Return aCol
    End Function

    ''' <summary>
    ''' Turns "3,7" into "NameA,NameB". An oid with no name gives "": it vanishes at the front
    ''' because strGrp is still empty, but leaves a trailing "," later in the list.
    ''' </summary>
    Public Function GetTransmissionGrpNameString(ByVal arrStr As String) As String
        Dim aArray As Array
        aArray = Split(arrStr, ",")
        Dim aIndex As Integer
        Dim strGrp As String = ""

        For aIndex = 0 To UBound(aArray, 1)
            If strGrp = "" Then
                strGrp = GetTransmissionGrpNameByOid(aArray(aIndex))
            Else
                strGrp = strGrp & "," & GetTransmissionGrpNameByOid(aArray(aIndex))
            End If
        Next

        Return strGrp
    End Function

    ''' <summary>
    ''' Uses local variables, so the class aDT and aRow that GetFilters is looping over are left
    ''' untouched.
    ''' </summary>
    Public Function GetTransmissionGrpNameByOid(ByVal oid As String) As String
        Dim aSql As String = "SELECT * FROM fl_transmission_option WHERE oid = " & oid
        Dim aDT As DataTable = FluidMgr.aFluidConfigDB.GetDT(aSql)
        If aDT.Rows.Count > 0 Then
            Dim aRow As DataRow = aDT.Rows(0)
            Return aRow.Item("TransmissionGpName")
        Else
            Return ""
        End If
    End Function


End Class
