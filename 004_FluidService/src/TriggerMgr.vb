' Passes the two send checks to one CommProfileMgr created with the object and writes a timer log
' line first. Whatever gets sent is decided inside CommProfileMgr.CheckSend and CheckHtmlSend.
Imports System.Timers
Imports System.Web.Mail

Imports ZaltaVo
Imports LogLib
Imports mCoreLib


Public Class TriggerMgr

#Region "Declaration Section"
	Private dt As DataTable
    Private dr As DataRow

	Private aCommProfileMgr As CommProfileMgr

#End Region

#Region "Initialization"

	Public Sub New()
        aCommProfileMgr = New CommProfileMgr()
	End Sub

#End Region

#Region "Send SMS Trigger"

    Public Sub CheckSend()
        UtilServiceCommon.DebugTimerLog("Check for messages that need to be send")
        aCommProfileMgr.CheckSend()

    End Sub

    Public Sub CheckHtmlSend()
        UtilServiceCommon.DebugTimerLog("Check for Html messages that need to be send")
        aCommProfileMgr.CheckHtmlSend()
    End Sub

#End Region

End Class
