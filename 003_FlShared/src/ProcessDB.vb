Imports System.Data

Public Class ProcessDB

    Inherits QuaroRel.GenericDB

    Private aFaxIDTable As String = "fl_faxid"
    Private aPrintTable As String = "fl_print"

    Sub New()
        MyBase.SetConnStr(UtilElleVia.ProcessDBConnStr, "System.Data.OleDb")
    End Sub

    'get next id of ellevia's internal use and update fax id table
    'if some problem, returns -1
    Function GetNextFaxID() As Long
        ' The first row of the fax id table holds the last id issued. That id is incremented,
        ' stamped with the current time and saved, so a stored 41 yields 42; an empty table gives
        ' -1.
        Dim aDT As DataTable
        Dim aRow As DataRow
        Dim tNextID As Long = -1
        aDT = GetDTAll(aFaxIDTable)
        If aDT.Rows.Count > 0 Then
            aRow = aDT.Rows(0)
            tNextID = aRow("faxid") + 1
            aRow.BeginEdit()
            aRow("faxid") = tNextID
            aRow("logdate") = Now
            aRow.EndEdit()
            UpdateDT(aDT)
        End If
        Return tNextID
    End Function

    Function GetFaxIDStr(ByVal inFaxID As Long) As String
        ' Pads the id to ten digits, so 42 becomes 0000000042.
        Return Format(inFaxID, "0000000000")
    End Function

    Function GetNextFaxIDStr() As String
        Dim aFaxID As Long = GetNextFaxID()
        If aFaxID > -1 Then
            GetNextFaxIDStr = GetFaxIDStr(aFaxID)
        Else
            GetNextFaxIDStr = ""
        End If
    End Function

    ''' <summary>
    ''' Stamps the current time on the print table row whose oid is -1, and returns False when that
    ''' row does not exist.
    ''' </summary>
    Function AddPrintTrigger() As Boolean
        Dim aDT As DataTable
        Dim aRow As DataRow
        Dim tReturn As Boolean = False
        aDT = GetDTByOID(aPrintTable, "-1")
        If aDT.Rows.Count > 0 Then
            aRow = aDT.Rows(0)
            aRow.BeginEdit()
            aRow("triggerdate") = Now
            aRow.EndEdit()
            UpdateDT(aDT)
            tReturn = True
        End If
        Return tReturn
    End Function

End Class
