' Holds process-wide settings and state for the attendant. These cover log and working paths, the
' event log identity, mail templates and server tables, notice options, retry settings and the
' current availability table. As module-level fields, every part of the program shares the same
' copies. The path fields are computed once from the parent of the application's base directory.
Imports QuaroRel
Imports FlShared

Module UtilFluidMonitorAttendant
	''' <summary>
	''' The log and working folders are rooted one level above the base directory.
	''' </summary>
	Public MainPath As String = UtilProc.GetParentFolder(System.AppDomain.CurrentDomain.BaseDirectory)
	Public Const EvtLogSrc As String = "Fluid Monitor Attendant"
	Public Const EvtLogName As String = "Application"
	Public Const EvtLogMach As String = "."
	Public ProcessFilePath As String = MainPath + "\log\attprocess.txt"
	Public SMTPOutFilePath As String = MainPath + "\log\fl_smtp_out.txt"
	Public ErrorFilePath As String = MainPath + "\log\atterror.txt"
	Public AvailFilePath As String = MainPath + "\log\avail.txt"
	Public WorkFilePath As String = MainPath + "\working\scanfolder"
	''' <summary>
	''' These two string codes distinguish the batch and watch modes of operation.
	''' </summary>
	Public OpsBatch As String = "1"
	Public OpsWatch As String = "2"
	' ScanRow should be a global variable. It represents the record row for 
	' the number/email that was just OCR scanned
	Public MailServerHT As Hashtable = Nothing
	Public ScanRow As DataRow = Nothing
	Public SrcDataLoc As String = ""
	Public SrcDataSep As String = ""
	Public SenderEmailTemplate As String = ""
	Public RecipientEmailTemplate As String = ""
	Public SubjectTemplate As String = ""
	Public BodyTemplate As String = ""
	Public ScheduleTemplate As String = ""
	Public MailAtt As String = ""
	Public DestServerHT As Hashtable = Nothing

	''' <summary>
	''' Notice flags are held as "0" or "1" strings, starting off.
	''' </summary>
	Public NoticeSuccess As String = "0"
	Public NoticeFailure As String = "0"
	Public NoticeSuccessEmail As String = ""
	Public NoticeFailureEmail As String = ""
	Public FolderSuccess As String = ""
	Public FolderFailure As String = ""
	Public AdminEmail As String = "admin@mailhost.example"
	Public AdminName As String = "Fluid Monitor Admin"
	''' <summary>
	''' The tries and retry intervals are plain counts and waits, read elsewhere by the queue and
	''' mail-sending code.
	''' </summary>
	Public QueueTotalTries As Integer = 4
	Public QueueRetryInterval As Integer = 300
	Public SendMailTotalTries As Integer = 4
	Public SendMailRetryInterval As Integer = 300
	Public RunNo As Long = 0
	''' <summary>
	''' AvailDT is Nothing until assigned, so readers must load it first.
	''' </summary>
	Public AvailDT As DataTable
End Module
