' Reads multipage TIFF files and rewrites them page by page, either as 1-bit CCITT images or as
' 32-bit colour. ResaveTiffBlackWhite draws each page onto a 32-bit canvas with GetRGBPage, which
' can stretch the page vertically, and then thresholds it to one bit per pixel with GetBWPage.
' Every writer follows the same GDI+ multipage order: Save the first page with the MultiFrame
' flag, SaveAdd each later page with FrameDimensionPage, then SaveAdd a Flush after the last page.
' The first page's bitmap is the save target and must stay alive until that flush.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Public Class TiffMgr

    ''' <summary>
    ''' Counts frames along the page dimension, so a single-image file gives 1. The stream stays
    ''' open until the image is disposed, because a GDI+ image needs the stream it was loaded from
    ''' for its whole lifetime.
    ''' </summary>
    Public Shared Function GetTifPages(ByVal inSrcFileName As String) As Integer
        Dim aTifPages As Integer = 0
        Dim aFileStream As New System.IO.FileStream(inSrcFileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
        Dim aImage As Image = Nothing

        Try
            aImage = Image.FromStream(aFileStream)
            aTifPages = aImage.GetFrameCount(FrameDimension.Page)
        Finally
            If aImage IsNot Nothing Then aImage.Dispose()
            aFileStream.Close()
        End Try

        Return aTifPages
    End Function

    ''' <summary>
    ''' Returns 2 when the horizontal resolution is more than 1.5 times the vertical one, 1
    ''' otherwise, and -1 when the file does not exist. For example, 204 by 98 dpi gives about 2.08,
    ''' so the result is 2.
    ''' </summary>
    Public Shared Function GetVertFactor(ByVal inSrcFileName As String) As Integer
        Dim aVertFactor As Integer = 1
        Dim aImage As Bitmap
        Dim aFileStream As FileStream

        If File.Exists(inSrcFileName) Then
            aFileStream = File.Open(inSrcFileName, FileMode.Open, FileAccess.Read)
            Try
                aImage = CType(Bitmap.FromStream(aFileStream), Bitmap)
                Try
                    If aImage.HorizontalResolution / aImage.VerticalResolution > 1.5 Then
                        aVertFactor = 2
                    End If
                Finally
                    aImage.Dispose()
                End Try
            Finally
                aFileStream.Close()
            End Try
        Else
            aVertFactor = -1 'return -1 on error, file not exist
        End If

        Return aVertFactor
    End Function


    ''' <summary>
    ''' Hands each source page to the encoder as it is, without redrawing it. Group picks the CCITT
    ''' compression (3 or 4), and the colour depth is 1 bit. The source bitmap is also the save
    ''' target, so it is disposed only once, in the Finally block.
    ''' </summary>
    Public Shared Sub ResaveTiffToGroup(ByVal sourcePath As String, _
                                            ByVal destPath As String, _
                                            ByVal group As Integer)
        Dim aTiffStream As FileStream = File.Open(sourcePath, FileMode.Open, FileAccess.Read)
        Dim srcBitmap As Bitmap = Nothing
        Try
            srcBitmap = CType(Bitmap.FromStream(aTiffStream), Bitmap)
            ' A 3-page file gives lastPage 2, and the loop covers pages 0, 1 and 2.
            Dim lastPage As Integer = srcBitmap.GetFrameCount(FrameDimension.Page) - 1
            Dim aCodec As ImageCodecInfo = GetTiffCodec()
            Dim aEncoderParams As EncoderParameters = GetBWEncoderParams(group)
            Dim destBitMap As Bitmap = Nothing

            Dim aSrcBitmap As Bitmap
            For aPageCnt As Integer = 0 To lastPage
                'Set page to convert:
                srcBitmap.SelectActiveFrame(FrameDimension.Page, aPageCnt)
                aSrcBitmap = srcBitmap

                'Resave:
                If aPageCnt = 0 Then
                    destBitMap = aSrcBitmap
                    destBitMap.Save(destPath, aCodec, aEncoderParams)
                Else
                    ' Param(0) is overwritten in place, so the same parameter set switches from
                    ' MultiFrame to FrameDimensionPage after the first page, while the compression
                    ' and depth entries carry over.
                    aEncoderParams.Param(0) = New EncoderParameter(Encoder.SaveFlag, CLng(EncoderValue.FrameDimensionPage))
                    destBitMap.SaveAdd(aSrcBitmap, aEncoderParams)
                End If

                ' On the last page a Flush SaveAdd closes the file; for a single-page source this
                ' runs right after the first Save.
                If aPageCnt = (srcBitmap.GetFrameCount(FrameDimension.Page) - 1) Then
                    aEncoderParams.Param(0) = New EncoderParameter(Encoder.SaveFlag, CLng(EncoderValue.Flush))
                    destBitMap.SaveAdd(aEncoderParams)     ' Close multipage tiff image
                End If
            Next
        Finally
            If srcBitmap IsNot Nothing Then srcBitmap.Dispose()
            'Close open stream:
            aTiffStream.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Each page is redrawn and thresholded instead of being passed to the encoder as it is.
    ''' vertFactor multiplies both the row count and the vertical dpi, so the physical size stays
    ''' the same: 1100 rows at 98 dpi become 2200 rows at 196 dpi.
    ''' </summary>
    Public Shared Sub ResaveTiffBlackWhite(ByVal sourcePath As String, _
                                            ByVal destPath As String, _
                                            ByVal vertFactor As Integer, _
                                            ByVal group As Integer)
        Dim aTiffStream As FileStream = File.Open(sourcePath, FileMode.Open, FileAccess.Read)
        Dim srcBitmap As Bitmap = Nothing
        Dim destBitMap As Bitmap = Nothing
        Try
            srcBitmap = CType(Bitmap.FromStream(aTiffStream), Bitmap)
            Dim lastPage As Integer = srcBitmap.GetFrameCount(FrameDimension.Page) - 1
            Dim aCodec As ImageCodecInfo = GetTiffCodec()
            Dim aEncoderParams As EncoderParameters = GetBWEncoderParams(group)
            Dim resizeRatio As Double = 1

            'Process all pages:
            For aPageCnt As Integer = 0 To lastPage
                'Set page to convert:
                srcBitmap.SelectActiveFrame(FrameDimension.Page, aPageCnt)
                ' resizeRatio stays 1, so only vertFactor changes the size. The 32bppArgb result
                ' gives GetBWPage its fixed 4 bytes per pixel.
                Dim aSrcBitmap As Bitmap = GetRGBPage(srcBitmap, resizeRatio, vertFactor)

                'Convert to Black White:
                Dim aSrcBitmapData As BitmapData = aSrcBitmap.LockBits(New Rectangle(0, 0, aSrcBitmap.Width, aSrcBitmap.Height), ImageLockMode.ReadOnly, aSrcBitmap.PixelFormat)
                ' Stride times Height covers every row, including any padding; because VB arrays
                ' take an upper bound, the buffer is one byte larger than the copy.
                Dim aImageSize As Integer = aSrcBitmapData.Stride * aSrcBitmapData.Height
                Dim aSrcBuffer(aImageSize) As Byte
                Marshal.Copy(aSrcBitmapData.Scan0, aSrcBuffer, 0, aImageSize)
                aSrcBitmap.UnlockBits(aSrcBitmapData)

                Dim aDestBitmap As New Bitmap(aSrcBitmap.Width, aSrcBitmap.Height, PixelFormat.Format1bppIndexed)
                ' The 1-bit page takes the stretched vertical resolution, matching the rows
                ' GetRGBPage produced.
                aDestBitmap.SetResolution(srcBitmap.HorizontalResolution, srcBitmap.VerticalResolution * vertFactor)
                Dim aDestBitmapData As BitmapData = aDestBitmap.LockBits(New Rectangle(0, 0, aDestBitmap.Width, aDestBitmap.Height), ImageLockMode.WriteOnly, PixelFormat.Format1bppIndexed)
                aImageSize = aDestBitmapData.Stride * aDestBitmapData.Height
                Dim aDestBuffer(aImageSize) As Byte
                ' GetBWPage fills the buffer, copies it into the locked bits and unlocks
                ' aDestBitmap, so the lock taken just above must not be released here.
                aDestBitmap = GetBWPage(aSrcBitmap, aSrcBitmapData, aSrcBuffer, aDestBitmap, aDestBitmapData, aDestBuffer, aImageSize)
                aSrcBitmap.Dispose()

                'Resave:
                If aPageCnt = 0 Then
                    ' The first page's bitmap is the multipage save target and is kept until the
                    ' Finally block; each later page is disposed as soon as SaveAdd has appended
                    ' it.
                    destBitMap = aDestBitmap
                    destBitMap.Save(destPath, aCodec, aEncoderParams)
                Else
                    aEncoderParams.Param(0) = New EncoderParameter(Encoder.SaveFlag, CLng(EncoderValue.FrameDimensionPage))
                    destBitMap.SaveAdd(aDestBitmap, aEncoderParams)
                    aDestBitmap.Dispose()
                End If

                If aPageCnt = (srcBitmap.GetFrameCount(FrameDimension.Page) - 1) Then
                    aEncoderParams.Param(0) = New EncoderParameter(Encoder.SaveFlag, CLng(EncoderValue.Flush))
                    destBitMap.SaveAdd(aEncoderParams)     ' Close multipage tiff image
                End If
            Next
        Finally
            If destBitMap IsNot Nothing Then destBitMap.Dispose()
            If srcBitmap IsNot Nothing Then srcBitmap.Dispose()
            'Close open stream:
            aTiffStream.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Picks the first installed encoder whose MIME type is image/tiff, or returns Nothing if none
    ''' matches.
    ''' </summary>
    Private Shared Function GetTiffCodec() As ImageCodecInfo
        Dim aEncoders() As ImageCodecInfo = ImageCodecInfo.GetImageEncoders()
        Dim aIdx As Integer

        For aIdx = 0 To aEncoders.Length - 1
            If aEncoders(aIdx).MimeType = "image/tiff" Then
                Return aEncoders(aIdx)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Fills three slots. Param(0) is the save flag, which the writers replace for each page.
    ''' Param(1) is the compression, with 3 mapping to CCITT3 and 4 to CCITT4. Param(2) is a colour
    ''' depth of 1 bit.
    ''' </summary>
    Private Shared Function GetBWEncoderParams(ByVal inGroup As Integer) As EncoderParameters
        Dim aEncoderParams As New EncoderParameters(3)
        'Setup first Encoder Parameter:
        aEncoderParams.Param(0) = New EncoderParameter(Encoder.SaveFlag, CLng(EncoderValue.MultiFrame))
        Select Case inGroup
            Case 3
                aEncoderParams.Param(1) = New EncoderParameter(Encoder.Compression, CLng(EncoderValue.CompressionCCITT3))
            Case 4
                aEncoderParams.Param(1) = New EncoderParameter(Encoder.Compression, CLng(EncoderValue.CompressionCCITT4))
        End Select
        aEncoderParams.Param(2) = New EncoderParameter(Encoder.ColorDepth, CLng(1))

        Return aEncoderParams
    End Function

    ''' <summary>
    ''' Draws the active frame of srcBmp onto a new 32bppArgb bitmap, stretching the whole source
    ''' rectangle to fill it. Width is scaled by resizeRatio and height by resizeRatio times
    ''' vertFactor, so 1728 by 1100 with ratio 1 and factor 2 becomes 1728 by 2200.
    ''' </summary>
    Private Shared Function GetRGBPage(ByVal srcBmp As Bitmap, ByVal resizeRatio As Double, ByVal vertFactor As Integer) As Bitmap
        Dim aGraph As Graphics
        Dim aDestBmp As Bitmap
        aDestBmp = New Bitmap(CInt((resizeRatio * srcBmp.Width)), CInt(resizeRatio * srcBmp.Height * vertFactor), PixelFormat.Format32bppArgb)
        aDestBmp.SetResolution(srcBmp.HorizontalResolution, srcBmp.VerticalResolution * vertFactor)

        aGraph = Graphics.FromImage(aDestBmp)
        aGraph.DrawImage(srcBmp, _
                             New Rectangle(0, 0, aDestBmp.Width, aDestBmp.Height), _
                             0, 0, _
                             srcBmp.Width, srcBmp.Height, _
                             GraphicsUnit.Pixel)
        aGraph.Dispose()
        Return aDestBmp
    End Function


    ''' <summary>
    ''' Packs one bit per pixel, first pixel in the highest bit. It sums the blue, green and red
    ''' bytes (offsets 0 to 2) of each 4-byte pixel. A bit is set when the sum is over 600, e.g.
    ''' 250+250+255=755.
    ''' </summary>
    Private Shared Function GetBWPage(ByVal srcBitmap As Bitmap, _
                                    ByVal srcBitmapData As BitmapData, _
                                    ByVal srcBuffer() As Byte, _
                                    ByVal destBitmap As Bitmap, _
                                    ByVal destBitmapData As BitmapData, _
                                    ByVal destBuffer() As Byte, _
                                    ByVal imageSize As Integer) As Bitmap
        Dim aSrcIdx As Integer = 0
        Dim aDestIdx As Integer = 0
        Dim aPxScan As Integer = 0
        Dim aRGBbyte As Byte = 0
        Dim aRGB As Byte = 0
        Dim threshold As Integer = 600

        Dim aRowIdx As Integer
        Dim aColIdx As Integer
        ' Each row restarts both indices from its own stride, so bits never run from one row into
        ' the next and destination row padding stays zero.
        For aRowIdx = 0 To srcBitmap.Height - 1
            aSrcIdx = aRowIdx * srcBitmapData.Stride
            aDestIdx = aRowIdx * destBitmapData.Stride

            aRGBbyte = 0
            ' aRGB is the mask for the current bit; it starts at the most significant bit, 128,
            ' and shifts right once per pixel.
            aRGB = 128

            For aColIdx = 0 To srcBitmap.Width - 1
                aPxScan = srcBuffer(aSrcIdx)
                aPxScan = aPxScan + srcBuffer(aSrcIdx + 1)
                aPxScan = aPxScan + srcBuffer(aSrcIdx + 2)

                If aPxScan > threshold Then
                    aRGBbyte = CType(aRGBbyte + aRGB, Byte)
                End If
                ' When the mask reaches 1, the byte holds eight pixels and is stored, and the mask
                ' resets to 128 for the next byte.
                If aRGB = 1 Then
                    destBuffer(aDestIdx) = aRGBbyte
                    aDestIdx = aDestIdx + 1
                    aRGBbyte = 0
                    aRGB = 128
                Else
                    aRGB = aRGB >> 1
                End If

                'Update Source Buffer Index:
                aSrcIdx += 4
            Next
            ' A width that is not a multiple of 8 leaves a partial byte. For width 10, pixels 9
            ' and 10 land in bits 128 and 64 of the second byte, the mask is then 32, and that
            ' byte is stored here with its low bits zero.
            If Not (aRGB = 128) Then
                destBuffer(aDestIdx) = aRGBbyte
            End If
        Next

        'Converting the buffer back to bitmap
        Marshal.Copy(destBuffer, 0, destBitmapData.Scan0, imageSize)
        ' Unlocking here completes the lock taken in ResaveTiffBlackWhite; the bitmap returned is
        ' the same object that was passed in.
        destBitmap.UnlockBits(destBitmapData)

        Return destBitmap
    End Function

    ''' <summary>
    ''' Redraws every page at its own size into 32-bit colour and saves the pages as a multipage
    ''' TIFF with only the save flag set, so no compression or colour depth is requested.
    ''' </summary>
    Private Shared Sub ResaveTiffColor(ByVal sourcePath As String, _
                                            ByVal destPath As String)
        Dim aTiffStream As FileStream = File.Open(sourcePath, FileMode.Open, FileAccess.Read)
        Dim srcBitmap As Bitmap = CType(Bitmap.FromStream(aTiffStream), Bitmap)
        Dim lastPage As Integer = srcBitmap.GetFrameCount(FrameDimension.Page) - 1
        Dim aCodec As ImageCodecInfo = GetTiffCodec()
        Dim aEncoderParams As EncoderParameters = GetTiffColorEncoderParams()
        Dim resizeRatio As Double = 1
        Dim destBitMap As Bitmap = Nothing

        Dim aSrcBitmap As Bitmap
        Dim aDestBitmap As Bitmap
        For aPageCnt As Integer = 0 To lastPage
            'Set page to convert:
            srcBitmap.SelectActiveFrame(FrameDimension.Page, aPageCnt)
            aDestBitmap = GetRGBPage(srcBitmap, resizeRatio, 1)
            aSrcBitmap = aDestBitmap

            'Resave:
            If aPageCnt = 0 Then
                destBitMap = aSrcBitmap
                destBitMap.Save(destPath, aCodec, aEncoderParams)
            Else
                aEncoderParams.Param(0) = New EncoderParameter(Encoder.SaveFlag, CLng(EncoderValue.FrameDimensionPage))
                destBitMap.SaveAdd(aSrcBitmap, aEncoderParams)
            End If

            If aPageCnt = (srcBitmap.GetFrameCount(FrameDimension.Page) - 1) Then
                aEncoderParams.Param(0) = New EncoderParameter(Encoder.SaveFlag, CLng(EncoderValue.Flush))
                destBitMap.SaveAdd(aEncoderParams)     ' Close multipage tiff image
            End If
        Next

        'Close open stream:
        aTiffStream.Close()
    End Sub

    ''' <summary>
    ''' Holds a single slot, the save flag, which ResaveTiffColor replaces for later pages and for
    ''' the final flush.
    ''' </summary>
    Private Shared Function GetTiffColorEncoderParams() As EncoderParameters
        Dim aEncoderParams As New EncoderParameters(1)
        aEncoderParams.Param(0) = New EncoderParameter(Encoder.SaveFlag, CLng(EncoderValue.MultiFrame))
        Return aEncoderParams
    End Function

End Class
