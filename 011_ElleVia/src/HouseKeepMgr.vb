Imports FlShared
Imports QuaroRel

Public Class HouseKeepMgr
    ''' <summary>
    ''' Deletes expired upload and print files, expired temporary send folders and old fax log rows.
    ''' </summary>
    Public Shared Sub HouseKeep()
        Try
            ' Expiry is measured from Now, with a limit of 30 for the upload and print files and
            ' 60 for the temporary send folders.
            UtilProc.DeleteExpFiles(UtilElleVia.GetFileUploadPath, Now, 30)
            UtilProc.DeleteExpFiles(UtilElleVia.GetIntPrintPath, Now, 30)
            UtilProc.DeleteExpFolders(UtilElleVia.GetFaxSendTempPath, Now, 60)

            Dim aFaxLogDB As New FaxLogDB
            Dim aNow As DateTime
            Dim aSpan As TimeSpan

            aNow = Now
            ' Each log class is deleted only when its flag is True. A span of TimeSpan.MaxValue
            ' means keep the logs; skipping it also avoids aNow - MaxValue, which would fall below
            ' DateTime.MinValue and throw. A 7-day span passes a cutoff of now minus 7 days.
            If CType(SentHT.Item("sentokdel"), Boolean) = True Then
                aSpan = CType(SentHT.Item("sentokdeltimespan"), TimeSpan)
                If aSpan <> TimeSpan.MaxValue Then
                    aFaxLogDB.DeleteLogs(aNow - aSpan, "send", "SUCCESS")
                End If
            End If

            If CType(SentHT.Item("sentfaildel"), Boolean) = True Then
                aSpan = CType(SentHT.Item("sentfaildeltimespan"), TimeSpan)
                If aSpan <> TimeSpan.MaxValue Then
                    aFaxLogDB.DeleteLogs(aNow - aSpan, "send", "FAILURE")
                End If
            End If

            If CType(RcvHT.Item("rcvokdel"), Boolean) = True Then
                aSpan = CType(RcvHT.Item("rcvokdeltimespan"), TimeSpan)
                If aSpan <> TimeSpan.MaxValue Then
                    aFaxLogDB.DeleteLogs(aNow - aSpan, "rcv", "SUCCESS")
                End If
            End If

        Catch ex As Exception
            ErrLog("HouseKeepMgr:HouseKeep:" & ex.Message)
        End Try
    End Sub
End Class
