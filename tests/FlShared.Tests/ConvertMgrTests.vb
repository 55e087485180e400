Imports System.Drawing
Imports iTextSharp.text.pdf
Imports Xunit

Public Class ConvertMgrTests
    ''' <summary>
    ''' Each instance gets a unique temp folder whose path ends in a slash.
    ''' </summary>
    Private ReadOnly aDir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "flshared-conv-" & Guid.NewGuid.ToString("N"))).FullName & "/"

    <Fact>
    Public Sub MultiPageTiffBecomesOnePdfPagePerFrame()
        ' The fax is built as ElleVia builds it: pages imported into one TIFF by the fax engine.
        Dim aFM As New DataTech.FaxManNet.FaxMan
        ' Three frames, 500, 600 and 700 pixels wide by 600 high, each with a black bar of a
        ' different width.
        For i As Integer = 1 To 3
            Using aPage As New Bitmap(400 + i * 100, 600)
                Using g As Graphics = Graphics.FromImage(aPage)
                    g.Clear(Color.White)
                    g.FillRectangle(Brushes.Black, 10, 10, 50 * i, 50)
                End Using
                aPage.Save(aDir & "p" & i & ".tif", Imaging.ImageFormat.Tiff)
            End Using
            ' Each call adds the page to fax.tif, building one multi-frame TIFF.
            aFM.ImportFiles(aDir & "p" & i & ".tif", aDir & "fax.tif", 0)
        Next

        Dim aStatus As String = Nothing
        ' On success the status is "" and the PDF is written beside the TIFF with the same base
        ' name.
        Dim aPdf As String = ConvertMgr.ConvertTif2PDFAuto(aDir & "fax.tif", aStatus)

        Assert.Equal("", aStatus)
        Assert.Equal(aDir & "fax.pdf", aPdf)
        Dim aReader As New PdfReader(aPdf)
        Assert.Equal(3, aReader.NumberOfPages)
        ' Each page is the size of its frame: widths 500 and 700 pixels, at one resolution.
        Assert.Equal(500 / 700, aReader.GetPageSize(1).Width / aReader.GetPageSize(3).Width, 3)
    End Sub

    <Fact>
    Public Sub HtmlBecomesPdf()
        Dim aPdf As String = aDir & "cover.pdf"
        ' The HTML is rendered straight to the given path; this short page fits on one PDF page.
        ConvertMgr.ConvertHtml2PDF("<html><body><h1>Fax cover</h1><p>To: <b>Sales</b></p></body></html>", aPdf)

        Assert.Equal(1, New PdfReader(aPdf).NumberOfPages)
    End Sub

End Class
