Imports System.Drawing
Imports System.Drawing.Imaging

Imports QuaroRel
Imports QuaroRel.UtilCommon
Imports DuoDimension
Imports iTextSharp.text
Imports iTextSharp.text.pdf

Public Class ConvertMgr

    'in tifFile returns pdfFile
    Public Shared Function ConvertTif2PDFAuto(ByVal inFileName As String, ByRef outStatus As String) As String
        ' The PDF is written beside the source with the same name and a pdf extension, and
        ' outStatus receives ConvertTif2PDF's result, which is empty when no error was caught.
        Dim outFile As String = UtilProc.ChangeExt(inFileName, "pdf")
        outStatus = ConvertTif2PDF(inFileName, outFile)
        Return outFile
    End Function

    ''' <summary>
    ''' Returns an empty string on success, and also when the source file does not exist, in which
    ''' case nothing is written. Otherwise it returns the message of the last exception caught, and
    ''' a failing page does not stop the remaining pages.
    ''' </summary>
    Public Shared Function ConvertTif2PDF(ByVal inSrcFileName As String _
                    , ByVal inDestFileName As String) As String
        Dim lReturnStr As String = ""

        Try
            'test source file should be tif
            If System.IO.File.Exists(inSrcFileName) Then

                Dim sourceImage As New Bitmap(inSrcFileName.Replace("\"c, "/"c))

                'delete existing destination file once its source is read
                If System.IO.File.Exists(inDestFileName) Then
                    System.IO.File.Delete(inDestFileName)
                End If

                Dim sizeData As New iTextSharp.text.Rectangle(sourceImage.Width, sourceImage.Height)
                Dim doc As New Document(sizeData)

                Dim i, page As Integer

                Dim writer As PdfWriter = PdfWriter.GetInstance(doc, New IO.FileStream(inDestFileName, IO.FileMode.Create))
                'get total number of pages
                page = sourceImage.GetFrameCount(FrameDimension.Page)

                doc.Open()

                ' Get the PDF content (The graphics pointer) 
                Dim cb As PdfContentByte = writer.DirectContent()


                ' Each TIFF frame becomes its own PDF page; the frame is re-encoded as PNG in
                ' memory so that iTextSharp can load it.
                For i = 0 To page - 1
                    Try
                        sourceImage.SelectActiveFrame(FrameDimension.Page, i)

                        Dim ms As New IO.MemoryStream
                        sourceImage.Save(ms, ImageFormat.Png)
                        Dim resTiffImage As iTextSharp.text.Image = iTextSharp.text.Image.GetInstance(ms.ToArray)
                        resTiffImage.SetDpi(CInt(sourceImage.HorizontalResolution), CInt(sourceImage.VerticalResolution)) ' Mono's PNG encoder drops the resolution
                        ms.Close()
                        ms.Dispose()

                        ' Scaling by 7200/dpi percent turns each pixel into 72/dpi points, so the
                        ' page has the scan's physical size. For example, a 1728-pixel-wide frame
                        ' at 200 dpi scales to 36 percent, which is 622.08 points or 8.64 inches.
                        ' With no resolution, the image stays at one point per pixel.
                        If resTiffImage.DpiX > 0 And resTiffImage.DpiY > 0 Then
                            resTiffImage.ScalePercent(7200 / resTiffImage.DpiX, 7200 / resTiffImage.DpiY)
                        End If

                        ' The page size is set before NewPage so that the new page matches this
                        ' frame's scaled image, which is then drawn from the lower-left origin to
                        ' fill it.
                        doc.SetPageSize(New iTextSharp.text.Rectangle(resTiffImage.ScaledWidth, resTiffImage.ScaledHeight))
                        doc.NewPage()

                        resTiffImage.SetAbsolutePosition(0, 0)

                        cb.AddImage(resTiffImage)

                    Catch ex As Exception
                        lReturnStr = ex.Message
                    End Try
                Next

                doc.Close()

            End If

        Catch ex As Exception
            lReturnStr = ex.Message
        End Try

        Return lReturnStr

    End Function


    Public Shared Sub ConvertHtml2PDF(ByVal inSrcHtml As String, ByVal inDestFileName As String)

        HtmlToPdf.SetLicenseCode("YOUR-HTMLTOPDF-LICENSE-CODE")

        'declare object
        Dim convertor As New DuoDimension.HtmlToPdf()
        ' OpenHTML loads inSrcHtml, and SavePDF writes the rendered result to the destination
        ' path.
        convertor.OpenHTML(inSrcHtml)


        convertor.SavePDF(inDestFileName)

    End Sub



End Class
