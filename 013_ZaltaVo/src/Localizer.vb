Imports DevExpress.Web.ASPxHiddenField
Imports ZaltaVo.Resources

''' <summary>
''' The texts of the current language that the page scripts and exports need: confirmation
''' prompts put into the page's hidden field (read there as Embed.Get("DelPrompt") ...), the
''' fax service state and the CSV settings.
''' </summary>
Public Module Localizer

    Public Sub AddDelPrompt(ByVal inEmbed As ASPxHiddenField)
        inEmbed("DelPrompt") = MainResource.DelPrompt
    End Sub

    Public Sub AddConvertPDFPrompt(ByVal inEmbed As ASPxHiddenField)
        inEmbed("ConvertPDFPrompt") = MainResource.ConvertPDFPrompt
    End Sub

    Public Sub AddCancelFaxPrompt(ByVal inEmbed As ASPxHiddenField)
        inEmbed("CancelFaxPrompt") = MainResource.CancelFaxPrompt
    End Sub

    Public Sub AddSendFaxNoContentPrompt(ByVal inEmbed As ASPxHiddenField)
        inEmbed("SendFaxNoContentPrompt") = MainResource.SendFaxNoContentPrompt
    End Sub

    Public Sub AddUseIntTemplatePrompt(ByVal inEmbed As ASPxHiddenField)
        inEmbed("UseIntTemplatePrompt") = MainResource.UseIntTemplatePrompt
    End Sub

    Public Sub AddAutoDetectFaxDevicesPrompt(ByVal inEmbed As ASPxHiddenField)
        inEmbed("AutoDetectFaxDevicesPrompt") = MainResource.AutoDetectFaxDevicesPrompt
    End Sub

    ''' <summary>Empty while the fax service runs, else a message naming its state.</summary>
    Public Function FaxServiceStatus(ByVal inStatus As String) As String
        If inStatus = System.ServiceProcess.ServiceControllerStatus.Running.ToString() Then Return ""
        Return String.Format(MainResource.FaxServiceNotRunning, inStatus)
    End Function

    ''' <summary>CSV in the list separator of the current culture, UTF-8.</summary>
    Public Function GetCSVExportOptions() As DevExpress.XtraPrinting.CsvExportOptions
        Return New DevExpress.XtraPrinting.CsvExportOptions With {.Separator = Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator, .Encoding = Text.Encoding.UTF8}
    End Function

End Module
