Imports Xunit

Public Class UtilLicenseTests

    ''' <summary>
    ''' Both keys are malformed, one short and one longer; each must give an invalid result that
    ''' stops the caller going on.
    ''' </summary>
    <Theory>
    <InlineData("ABCDEF")>
    <InlineData("MDAwMDAwMDAwMDAwMDAwMDAwMDAwMDAwMDAwMDAw")>
    Public Sub GetLicenseDetailsRefusesMalformedKey(ByVal inKey As String)
        Dim aDetails As Hashtable = UtilLicense.GetLicenseDetails(inKey)

        Assert.False(CBool(aDetails("validlic")))
        Assert.False(CBool(aDetails("canproceed")))
        Assert.Equal("Invalid license key", aDetails("licstatustext"))
    End Sub

End Class
