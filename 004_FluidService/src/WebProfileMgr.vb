' Creates and holds a ZaltaVo.WebProfileMgr and a LogMgr. The ZaltaVo prefix keeps the type name
' from resolving to this class itself.
Imports mCoreLib
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Net.Mail

Imports ZaltaVo
Imports LogLib
Imports FluidPOP3

Public Class WebProfileMgr

#Region "Declaration Section"


	Private dt As DataTable
	Private dr As DataRow

	Private aWebProfileMgr As ZaltaVo.WebProfileMgr
	Private aWebProfile As ZaltaVo.WebProfile
    Private aYahooMailMgr As ZaltaVo.YahooMailMgr

	Private aLogMgr As LogMgr
#End Region

#Region "Initialization"

	Public Sub New()
		aWebProfileMgr = New ZaltaVo.WebProfileMgr
		aLogMgr = New LogMgr
    End Sub
#End Region

End Class
