' Stand-in for DuoDimension.HtmlToPdf: renders an HTML string to an A4 PDF through the NuGet
' package HtmlRenderer.PdfSharp, with Debian's DejaVu fonts (PdfSharp cannot read fonts through
' GDI under Mono; italics are slanted from the upright face).
Imports PdfSharp.Fonts
Imports TheArtOfDev.HtmlRenderer.PdfSharp

Namespace DuoDimension

    Public Class HtmlToPdf
        Private aHtml As String = ""

        Shared Sub New()
            GlobalFontSettings.FontResolver = New DejaVuFonts()
        End Sub

        ''' <summary>Takes the code the caller was given; this converter needs none.</summary>
        Public Shared Sub SetLicenseCode(ByVal inCode As String)
        End Sub

        Public Sub OpenHTML(ByVal inHtml As String)
            aHtml = inHtml
        End Sub

        Public Sub SavePDF(ByVal inFile As String)
            PdfGenerator.GeneratePdf(aHtml, PdfSharp.PageSize.A4).Save(inFile)
        End Sub

        Private Class DejaVuFonts
            Implements IFontResolver

            Public Function ResolveTypeface(ByVal familyName As String, ByVal isBold As Boolean, ByVal isItalic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
                Return New FontResolverInfo("DejaVuSans" & If(isBold, "-Bold", ""), False, isItalic)
            End Function

            Public Function GetFont(ByVal faceName As String) As Byte() Implements IFontResolver.GetFont
                Return IO.File.ReadAllBytes("/usr/share/fonts/truetype/dejavu/" & faceName & ".ttf")
            End Function
        End Class
    End Class

End Namespace
