' Part of the fax engine stand-in (DataTech.FaxManNet): reads a document's pages (TIFF and other
' images through System.Drawing, PDF through Docnet/pdfium; 200 dpi where a source gives none) and
' writes them as a black-and-white multi-page fax TIFF (CCITT G4) through LibTiff.NET.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices
Imports BitMiracle.LibTiff.Classic
Imports Docnet.Core
Imports Docnet.Core.Models

Namespace DataTech.FaxManNet

    Friend Module TiffPages

        Private Const PdfDpi As Integer = 200

        Private Class Page
            Public Width, Height As Integer
            Public Dpi As Single
            Public Bgra As Byte()
        End Class

        Function Count(ByVal inFile As String) As Integer
            Using aImage As Image = Image.FromStream(New MemoryStream(File.ReadAllBytes(inFile)))
                Return aImage.GetFrameCount(FrameDimension.Page)
            End Using
        End Function

        Private Function Read(ByVal inFile As String) As List(Of Page)
            Dim aPages As New List(Of Page)
            If Path.GetExtension(inFile).ToUpper = ".PDF" Then
                Using aDoc = DocLib.Instance.GetDocReader(inFile.Replace("\"c, "/"c), New PageDimensions(PdfDpi / 72))
                    For i As Integer = 0 To aDoc.GetPageCount() - 1
                        Using aPage = aDoc.GetPageReader(i)
                            aPages.Add(New Page With {.Width = aPage.GetPageWidth(), .Height = aPage.GetPageHeight(), .Dpi = PdfDpi, .Bgra = aPage.GetImage()})
                        End Using
                    Next
                End Using
            Else
                Using aImage As New Bitmap(New MemoryStream(File.ReadAllBytes(inFile)))
                    For i As Integer = 0 To aImage.GetFrameCount(FrameDimension.Page) - 1
                        aImage.SelectActiveFrame(FrameDimension.Page, i)
                        Using aFrame As New Bitmap(aImage)
                            Dim aData As BitmapData = aFrame.LockBits(New Rectangle(0, 0, aFrame.Width, aFrame.Height), ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
                            Dim aPage As New Page With {.Width = aFrame.Width, .Height = aFrame.Height, .Dpi = If(aImage.HorizontalResolution > 1, aImage.HorizontalResolution, PdfDpi)}
                            ReDim aPage.Bgra(aPage.Width * aPage.Height * 4 - 1)
                            Marshal.Copy(aData.Scan0, aPage.Bgra, 0, aPage.Bgra.Length)
                            aFrame.UnlockBits(aData)
                            aPages.Add(aPage)
                        End Using
                    Next
                End Using
            End If
            Return aPages
        End Function

        ''' <summary>Writes the source's pages to the destination, after the pages it already holds.</summary>
        Sub Import(ByVal inSrcFile As String, ByVal inDestFile As String)
            Dim aPages As List(Of Page) = If(File.Exists(inDestFile), Read(inDestFile), New List(Of Page))
            aPages.AddRange(Read(inSrcFile))
            Using aTiff As Tiff = Tiff.Open(inDestFile, "w")
                For n As Integer = 0 To aPages.Count - 1
                    Dim aPage As Page = aPages(n)
                    aTiff.SetField(TiffTag.IMAGEWIDTH, aPage.Width)
                    aTiff.SetField(TiffTag.IMAGELENGTH, aPage.Height)
                    aTiff.SetField(TiffTag.BITSPERSAMPLE, 1)
                    aTiff.SetField(TiffTag.SAMPLESPERPIXEL, 1)
                    aTiff.SetField(TiffTag.PHOTOMETRIC, Photometric.MINISWHITE)
                    aTiff.SetField(TiffTag.COMPRESSION, Compression.CCITTFAX4)
                    aTiff.SetField(TiffTag.ROWSPERSTRIP, aPage.Height)
                    aTiff.SetField(TiffTag.XRESOLUTION, aPage.Dpi)
                    aTiff.SetField(TiffTag.YRESOLUTION, aPage.Dpi)
                    aTiff.SetField(TiffTag.RESOLUTIONUNIT, ResUnit.INCH)
                    aTiff.SetField(TiffTag.SUBFILETYPE, FileType.PAGE)
                    aTiff.SetField(TiffTag.PAGENUMBER, n, aPages.Count)
                    Dim aRow((aPage.Width + 7) \ 8 - 1) As Byte
                    For y As Integer = 0 To aPage.Height - 1
                        Array.Clear(aRow, 0, aRow.Length)
                        For x As Integer = 0 To aPage.Width - 1
                            Dim p As Integer = (y * aPage.Width + x) * 4
                            ' A pixel is black where it is opaque and darker than mid grey.
                            If aPage.Bgra(p + 3) > 127 AndAlso CInt(aPage.Bgra(p)) + aPage.Bgra(p + 1) + aPage.Bgra(p + 2) < 384 Then
                                aRow(x \ 8) = aRow(x \ 8) Or CByte(&H80 >> (x Mod 8))
                            End If
                        Next
                        aTiff.WriteScanline(aRow, y)
                    Next
                    aTiff.WriteDirectory()
                Next
            End Using
        End Sub

    End Module

End Namespace
