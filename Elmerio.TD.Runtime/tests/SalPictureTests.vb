Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports Elmerio.TD.Runtime.Windows

Public Class SalPictureTests
    ''' <summary>
    ''' Builds a fresh 4 by 3 bitmap on each call, with one known pixel at (1, 2) to compare after
    ''' decoding.
    ''' </summary>
    Private Shared Function NewPicture() As Bitmap
        Dim picture As New Bitmap(4, 3)
        picture.SetPixel(1, 2, Color.FromArgb(10, 20, 30))
        Return picture
    End Function

    <Fact>
    Public Sub ImagesRoundTripThroughBinaryWithTheirPictureFormat()
        ' Starts at -1 so the next assertion shows that ImageToBinary wrote its format code into
        ' this ByRef argument instead of leaving it as it was.
        Dim format As Long = -1
        Dim png As Byte() = SalPicture.ImageToBinary(NewPicture(), ImageFormat.Png, format)
        Assert.Equal(SalPicture.PIC_ImageTypeNone, format)
        ' These PNG bytes are decoded under the bitmap code, so the decoder is expected to go by
        ' the bytes themselves. The exact ARGB of the pixel shows a lossless round trip.
        Dim back As Bitmap = CType(SalPicture.BinaryToImage(png, SalPicture.PIC_FormatBitmap, False), Bitmap)
        Assert.Equal(4, back.Width)
        Assert.Equal(Color.FromArgb(10, 20, 30).ToArgb(), back.GetPixel(1, 2).ToArgb())

        Dim bmp As Byte() = SalPicture.ImageToBinary(NewPicture(), ImageFormat.Bmp, format)
        Assert.Equal(SalPicture.PIC_FormatBitmap, format)
        ' A BMP file starts with the ASCII letters BM, so a first byte equal to B shows the output
        ' really is BMP.
        Assert.Equal(AscW("B"c), CInt(bmp(0)))

        ' A MemoryBmp request is written as PNG and reported with PNG's code.
        Dim memory As Byte() = SalPicture.ImageToBinary(NewPicture(), ImageFormat.MemoryBmp, format)
        Assert.Equal(SalPicture.PIC_ImageTypeNone, format)
        Assert.Equal(CByte(&H89), memory(0))

        ' Bytes that are no icon fall back to the general decoder.
        Assert.Equal(4, SalPicture.BinaryToImage(png, SalPicture.PIC_FormatIcon, True).Width)
    End Sub

    <Fact>
    Public Sub BinaryToImageSkipsTheStoredPictureHeader()
        Dim format As Long
        Dim bmp As Byte() = SalPicture.ImageToBinary(NewPicture(), ImageFormat.Bmp, format)
        ' Stored data is a text tag, then nine zero bytes (New Byte(8) has upper bound 8), then
        ' the BMP bytes. A height of 3 shows that BinaryToImage skipped all 18 bytes in front of
        ' the image.
        Dim stored As New List(Of Byte)(System.Text.Encoding.ASCII.GetBytes("GUPTA:BMP"))
        stored.AddRange(New Byte(8) {})
        stored.AddRange(bmp)
        Assert.Equal(3, SalPicture.BinaryToImage(stored.ToArray(), SalPicture.PIC_FormatBitmap, True).Height)

        Dim jpeg As Byte() = SalPicture.ImageToBinary(NewPicture(), ImageFormat.Jpeg, format)
        Assert.Equal(SalPicture.PIC_ImageTypeJPEG, format)
        ' This tag is one character longer, so 19 bytes precede the image here, and both lengths
        ' must decode. Only the width is checked because JPEG is lossy.
        stored = New List(Of Byte)(System.Text.Encoding.ASCII.GetBytes("GUPTA:JPEG"))
        stored.AddRange(New Byte(8) {})
        stored.AddRange(jpeg)
        Assert.Equal(4, SalPicture.BinaryToImage(stored.ToArray(), SalPicture.PIC_FormatBitmap, True).Width)

        ' Nothing, and four bytes that form no picture, both give Nothing instead of an exception.
        Assert.Null(SalPicture.BinaryToImage(Nothing, SalPicture.PIC_FormatBitmap, True))
        Assert.Null(SalPicture.BinaryToImage(New Byte() {1, 2, 3, 4}, SalPicture.PIC_FormatBitmap, True))
    End Sub
End Class

Public Class SalResourceTests
    <Fact>
    Public Sub PicturesLoadedFromFilesAreKeptUnderNumbersUntilFreed()
        Dim picturePath As String = Path.Combine(Path.GetTempPath(), "salresource_test.bmp")
        Dim source As New Bitmap(3, 3)
        source.SetPixel(2, 1, Color.FromArgb(10, 20, 30))
        source.Save(picturePath, ImageFormat.Bmp)

        ' The load flag and the format code are combined with Or. A number above zero means the
        ' picture was stored, and zero means loading failed.
        Dim number As Integer = SalResource.VisPicLoadNumber(SalPicture.PIC_LoadFile Or SalPicture.PIC_FormatBitmap, picturePath, "")
        Assert.True(number > 0)
        Dim picture As Bitmap = CType(SalResource.GetResource(number), Bitmap)
        ' The lookup works both ways. The colour expected below is 30*65536 + 20*256 + 10 =
        ' 1971210, with blue in the highest byte.
        Assert.Equal(number, SalResource.GetResourceNumber(picture))
        ' Sal colours are 0x00BBGGRR; a pixel outside the picture gives MIMG_COLOR_UNDEF.
        Assert.Equal(30L * 65536 + 20 * 256 + 10, SalResource.MImgGetPixelColor(number, 2, 1))
        Assert.Equal(SalPicture.MIMG_COLOR_UNDEF, SalResource.MImgGetPixelColor(number, 9, 9))

        ' Without the file flag an existing file is still loaded; a file that is no picture is not.
        Assert.IsType(Of Bitmap)(SalResource.VisPicLoad(0, picturePath, ""))
        Dim textFile As String = Path.ChangeExtension(picturePath, ".txt")
        File.WriteAllText(textFile, "no picture")
        Assert.Equal(0, SalResource.VisPicLoadNumber(SalPicture.PIC_LoadFile, textFile, ""))

        ' The first free returns 0 and drops the number, so GetResource gives Nothing. Freeing it
        ' again returns -1.
        Assert.Equal(0L, SalResource.VisPicFree(number))
        Assert.Null(SalResource.GetResource(number))
        Assert.Equal(-1L, SalResource.VisPicFree(number))
    End Sub

    <Fact>
    Public Sub FontsAreKeptUnderNumbersWithTheirEnhancements()
        ' Enhancement bits: 2 italic, 4 underline, 8 bold, 16 strikeout.
        Dim number As Integer = SalResource.VisFontLoadNumber("DejaVu Sans", 12, 8 Or 2)
        ' Enhancements 8 Or 2 = 10 map to Bold plus Italic, and the size 12 is kept as given.
        Dim font As Font = CType(SalResource.GetResource(number), Font)
        Assert.Equal(12.0F, font.Size)
        Assert.Equal(FontStyle.Bold Or FontStyle.Italic, font.Style)
        Assert.Equal(FontStyle.Underline Or FontStyle.Strikeout, CType(SalResource.VisFontLoad("DejaVu Sans", 10, 4 Or 16), Font).Style)

        ' A size of zero yields number 0, the same failure signal used for pictures. Unlike
        ' VisPicFree, VisFontFree reports success as a Boolean.
        Assert.Equal(0, SalResource.VisFontLoadNumber("DejaVu Sans", 0, 0))
        Assert.True(SalResource.VisFontFree(number))
        Assert.Null(SalResource.GetResource(number))
    End Sub
End Class
