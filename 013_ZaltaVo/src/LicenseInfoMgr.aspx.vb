' Holds license details in the LicenseInfo object and stores the license key in the fl_license
' table through LicenseInfoMgr. GetLicenseInfo reads the first row's key and passes it to
' ObleTo.UtilLicense.GetLicenseDetails, returning that Hashtable. When the table is empty, it asks
' for the details of an empty key instead. UpdateLicenseInfo writes a key back by editing the
' first row or inserting one, and GetNotConfLicenseInfo builds the object used before any key
' exists. CanProceed combines the Configured, ValidKey and ExpiredKey flags into a single gate.
Imports System.Web
Imports obleto

Public Class LicenseInfo
	
	Private aEndDate As DateTime
	Private aEndDateString As String = ""
	Private aProduct As String = ""
	Private aMainVersion As String = ""
	Private aLicenseKey As String = ""
	Private aLicenseLimit As String = ""
	Private aLicenseType As String = ""
	Private aTimeStamp as DateTime
	Private aTimeStampString As String = ""
	Private aRandom As String = ""
	Private aSignature As String = ""
	''' <summary>
	''' These start as not valid and expired, so a new object fails CanProceed until both flags are
	''' set otherwise.
	''' </summary>
	Private aValidKey As Boolean = False
	Private aExpiredKey As Boolean = True
		
	Private aConfigured As Boolean = False
	Private aLicenseLimitText As String = ""
	Private aLicenseTypeText As String = ""
	Private aLicenseStatusText As String = ""
	Private aMaintenanceText As String = ""
		
	Property EndDate() As DateTime
		Get
			Return aEndDate
		End Get
		Set(ByVal Value As DateTime)
			aEndDate = Value
		End Set
	End Property

	Property EndDateString() As String
		Get
			Return aEndDateString
		End Get
		Set(ByVal Value As String)
			aEndDateString = Value
		End Set
	End Property
	
	Property Product() As String
		Get
			Return aProduct
		End Get
		Set(ByVal Value As String)
			aProduct = Value
		End Set
	End Property
	
	Property MainVersion() As String
		Get
			Return aMainVersion
		End Get
		Set(ByVal Value As String)
			aMainVersion = Value
		End Set
	End Property

	Property LicenseKey() As String
		Get
			Return aLicenseKey
		End Get
		Set(ByVal Value As String)
			aLicenseKey = Value
		End Set
	End Property

	Property LicenseLimit() As String
		Get
			Return aLicenseLimit
		End Get
		Set(ByVal Value As String)
			aLicenseLimit = Value
		End Set
	End Property

	Property LicenseType() As String
		Get
			Return aLicenseType
		End Get
		Set(ByVal Value As String)
			aLicenseType = Value
		End Set
	End Property
  
 
	Property TimeStamp() As DateTime
		Get
			Return aTimeStamp
		End Get
		Set(ByVal Value As DateTime)
			aTimeStamp = Value
		End Set
	End Property

	Property TimeStampString() As String
		Get
			Return aTimeStampString
		End Get
		Set(ByVal Value As String)
			aTimeStampString = Value
		End Set
	End Property
 
	Property Random() As String
		Get
			Return aRandom
		End Get
		Set(ByVal Value As String)
			aRandom = Value
		End Set
	End Property

	Property Signature() As String
		Get
			Return aSignature
		End Get
		Set(ByVal Value As String)
			aSignature = Value
		End Set
	End Property
	
	Public Property ValidKey() As Boolean
		Get
			Return aValidKey
		End Get
		Set(ByVal Value As Boolean)
			aValidKey = Value
		End Set
	End Property

	Public Property ExpiredKey() As Boolean
		Get
			Return aExpiredKey
		End Get
		Set(ByVal Value As Boolean)
			aExpiredKey = Value
		End Set
	End Property

	Public Property Configured() As Boolean
		Get
			Return aConfigured
		End Get
		Set(ByVal Value As Boolean)
			aConfigured = Value
		End Set
	End Property
	
	Public Property LicenseTypeText() As String
		Get
			Return aLicenseTypeText
		End Get
		Set(ByVal Value As String)
			aLicenseTypeText = Value
		End Set
	End Property

	Public Property LicenseLimitText() As String
		Get
			Return aLicenseLimitText
		End Get
		Set(ByVal Value As String)
			aLicenseLimitText = Value
		End Set
	End Property
	
	Public Property LicenseStatusText() As String
		Get
			Return aLicenseStatusText
		End Get
		Set(ByVal Value As String)
			aLicenseStatusText = Value
		End Set
	End Property

	Public Property MaintenanceText() As String
		Get
			Return aMaintenanceText
		End Get
		Set(ByVal Value As String)
			aMaintenanceText = Value
		End Set
	End Property

	''' <summary>
	''' Returns True only when the license is configured, the key is valid and the key is not
	''' expired. For example, Configured=True, ValidKey=True and ExpiredKey=True gives False.
	''' </summary>
	Function CanProceed() As Boolean
		If Not(Configured AND ValidKey AND Not(ExpiredKey)) Then
			CanProceed = False
		Else
			CanProceed = True
		End If		
	End Function

End Class

Public Class LicenseInfoMgr
	Inherits AccessDB

	Private aSQL As String
	Private aDT As DataTable
	Private aRow As DataRow
	Private aTableName As String = "fl_license"
	
	''' <summary>
	''' A failure here is written to the console and not rethrown, so construction still succeeds.
	''' </summary>
	Sub new() 
		Try
			setconnstr(UtilConstants.ConfigDBConnStr)
		Catch ex As Exception
			Console.Write(ex.Message.ToString)
		End Try
	End Sub
	
	Public Function TestConnStr() As String
		Return UtilConstants.ConfigDBConnStr
	End Function
	
	''' <summary>
	''' Counts as configured whenever fl_license has at least one row, whatever that row's key
	''' contains.
	''' </summary>
	Function IsConfigured() As Boolean
		Dim aFlag As Boolean = False
		aDT = getDTAll(aTableName)
		If aDT.Rows.Count > 0 Then aFlag = True
		Return aFlag
	End Function

	Function GetLicenseInfo() As Hashtable		
		aDT = getDTAll(aTableName)
		Dim aHTBL As Hashtable
		If aDT.Rows.Count > 0 Then
			aRow = aDT.Rows(0)		
			' Only the first row's licensekey is read, through UtilCommon.FixNull, and passed to
			' GetLicenseDetails.
			aHTBL = ObleTo.UtilLicense.GetLicenseDetails(UtilCommon.FixNull(aRow("licensekey")), 0, 0, "2")
		Else
			aHTBL = ObleTo.UtilLicense.GetLicenseDetails("")
		End If
		Return aHTBL
	End Function

	''' <summary>
	''' Writes into the class-level aRow, so aRow must already point at the target row, as
	''' UpdateLicenseInfo arranges before calling this.
	''' </summary>
	Sub PopulateRow(ByVal inLicenseInfo As Hashtable)
		aRow("licensekey") = inLicenseInfo("licensekey")
	End Sub

	''' <summary>
	''' Edits the first row and stamps latest_used_dte, or adds a row stamped installed_dte when the
	''' table is empty. Rows after the first are never touched.
	''' </summary>
	Sub UpdateLicenseInfo(ByVal inLicenseInfo As Hashtable)
		aDT = getDTAll(aTableName)
		If aDT.Rows.Count > 0 Then
			aRow = aDT.Rows(0)
			aRow.BeginEdit()
			PopulateRow(inLicenseInfo)
			aRow("latest_used_dte") = now()
			aRow.EndEdit()
			UpdateDT(aDT)
		Else
			aRow = aDT.NewRow
			PopulateRow(inLicenseInfo)
			aRow("installed_dte") = now()
			aDT.Rows.Add(aRow)
			UpdateDT(aDT)
		End If
	End Sub
	
	''' <summary>
	''' Builds the state used before any key is stored; because Configured is False, CanProceed on
	''' this object returns False.
	''' </summary>
	Function GetNotConfLicenseInfo() As LicenseInfo
		Dim aLicenseInfo As New LicenseInfo
		aLicenseInfo.Configured = False
		aLicenseInfo.LicenseStatusText = "License information has not been configured."
		Return aLicenseInfo
	End Function

End Class
