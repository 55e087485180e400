' Provides exception logging helpers. LogEx writes to the Windows Application event log under a
' fixed source name, while LogExInfo and both LogExFile overloads write text to the error file or
' a given file through UtilProc.WriteLog.
Imports QuaroRel
Imports FlShared
Imports QuaroRel.Email
Imports System.Diagnostics
Imports ElleViaAtt.UtilFluidMonitorAttendant

Module UtilSvc

	Public Sub LogExInfo(inName As String)
		UtilProc.WriteLog("Exception - " + inName, ErrorFilePath, "")
	End Sub

	Public Sub LogEx(ex As Exception)
		LogExEvt(ex)
	End Sub

	Public Sub LogExEvt(ex As Exception)
		Try
			Dim SrcName As String = "Fluid Monitor Attendant"
			Dim EventLogVar As EventLog
			Dim evtsource As New System.Diagnostics.EventSourceCreationData(SrcName, "Application")
			' The source is registered only when absent, before the first entry can be written.
			If (Not EventLog.SourceExists(SrcName, ".")) Then
				EventLog.CreateEventSource(evtsource)
			End If
			EventLogVar = New EventLog("Application", ".", SrcName)
			Using EventLogVar
				' Entries are written as errors with event ID 8001.
				EventLogVar.WriteEntry(UtilCommon.GetExMessage(ex), EventLogEntryType.Error, 8001)
			End Using
		Catch ex2 As Exception
		End Try
	End Sub

	Public Sub LogExFile(inPrefix As String, ex As Exception)
		UtilProc.WriteLog(inPrefix + " " + UtilCommon.GetExMessage(ex), ErrorFilePath, "")
	End Sub

	Public Sub LogExFile(inPrefix As String, ex As Exception, inFilePath As String)
		UtilProc.WriteLog(inPrefix + " " + UtilCommon.GetExMessage(ex), inFilePath, "")
	End Sub


End Module
