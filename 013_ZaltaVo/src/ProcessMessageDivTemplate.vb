' Shows each grid row's ProcessedMessage value in a one-line, 100px-wide div that hides overflow
' and ends clipped text with an ellipsis.
Imports Microsoft.VisualBasic
Imports DevExpress.Web.ASPxGridView
Imports DevExpress.Web.ASPxEditors
Imports DevExpress.Web.ASPxClasses

Public Class ProcessMessageDivTemplate : Implements System.Web.UI.ITemplate
    Private Sub InstantiateIn(ByVal container As System.Web.UI.Control) Implements System.Web.UI.ITemplate.InstantiateIn
      
        ' The cast only succeeds when this template is used for a data cell, since it needs the
        ' row index and owning grid.
        Dim templateContainer As GridViewDataItemTemplateContainer = CType(container, GridViewDataItemTemplateContainer)

        Dim div As New System.Web.UI.HtmlControls.HtmlGenericControl
        div.TagName = "div"
        div.Style("text-overflow") = "ellipsis"
        div.Style("width") = "100px"
        div.Style("overflow") = "hidden"
        div.Style("white-space") = "nowrap"
        ' InnerText HTML-encodes the message, so markup in it shows as text.
        div.InnerText = templateContainer.Grid.GetRowValues(templateContainer.ItemIndex, "ProcessedMessage").ToString
        container.Controls.Add(div)
    End Sub
End Class
