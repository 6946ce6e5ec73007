Imports System.Drawing.Imaging
Imports System.IO
Imports System.Text
Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows
    ''' <summary>
    ''' SAL Picture Class
    ''' </summary>
    Public Class SalPicture

        Public Const PIC_FormatBitmap As Long = 1
        Public Const PIC_FormatIcon As Long = 2
        Public Const PIC_FormatObject As Long = 3
        Public Const PIC_ImageTypeNone As Long = 0
        Public Const PIC_ImageTypeBMP As Long = 1
        Public Const PIC_ImageTypeICON As Long = 2
        Public Const PIC_ImageTypeWMF As Long = 3
        Public Const PIC_ImageTypeTIFF As Long = 4
        Public Const PIC_ImageTypePCX As Long = 5
        Public Const PIC_ImageTypeGIF As Long = 6
        Public Const PIC_ImageTypeJPEG As Long = 7
        Public Const PIC_ImageTypeNuVEQ As Long = 8
        Public Const PIC_MinFormat As Long = 1
        Public Const PIC_MaxFormat As Long = 8
        Public Const PIC_FitSizeToFit As Long = 1
        Public Const PIC_FitBestFit As Long = 2
        Public Const PIC_FitScale As Long = 3
        Public Const PIC_LoadFile As Long = 1024
        Public Const PIC_LoadResource As Long = 512
        Public Const PIC_LoadSWinRes As Long = 2048
        Public Const PIC_LoadSWinStr As Long = 256
        Public Const PIC_LoadSmallIcon As Long = 4096
        Public Const PIC_LoadLargeIcon As Long = 8192
        Public Const MIMG_TYPE_UNKNOWN As Long = 0
        Public Const MIMG_COLOR_UNDEF As Long = 4294967295L

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Returns Nothing for a null array or when every decode attempt fails. Failures are
        ''' traced, never thrown.
        ''' </summary>
        Public Shared Function BinaryToImage(ByVal BinaryArray() As Byte, _
                                             ByVal PictureFormat As Long, _
                                             ByVal IsImageVersion As Boolean) As Drawing.Image
            If BinaryArray Is Nothing Then
                Return Nothing
            End If
            ' Examine the encoding type of the input array.  Since each encoding type has different embedded
            ' formatting we need to know how many leading bytes need to be skipped to get to the actual image
            ' data.
            Dim EncodingType As String
            Dim StartOffset As Integer = 0
            ' Arrays shorter than ten bytes are never checked for a header and decode from byte 0.
            If BinaryArray.Length >= 10 Then
                EncodingType = Encoding.ASCII.GetString(BinaryArray, 0, 10)
                ' Only arrays whose first ten ASCII characters start with this prefix have a
                ' header skipped. For example, a JPEG or TIFF header puts image data at byte 19
                ' (10 + 9), and any other prefixed header at byte 18 (9 + 9).
                If EncodingType.StartsWith("GUPTA:") Then
                    If EncodingType = "GUPTA:JPEG" Or EncodingType = "GUPTA:TIFF" Then
                        StartOffset = 10
                    Else
                        ' The offset is 9 on a Windows system
                        StartOffset = 9
                    End If

                    ' NOTE: In the Windows version of SQLWindows PICTURE variable .ImageBinary starts with a 
                    ' 4 byte binary flag plus a Null terminated string followed by another 4 byte binary flag of unknown
                    ' meaning.  In all testing thus far we seem to need to skip an additional 9 bytes beyond the above result.
                    StartOffset += 9
                End If
            End If

            ' The stream covers only the bytes after the header, so its Position 0 is StartOffset
            ' within the array.
            Dim MyMemoryStream As New MemoryStream(BinaryArray, StartOffset, BinaryArray.Length - StartOffset)
            If MyMemoryStream Is Nothing Then
                Return Nothing
            End If

            ' Icon decoding is tried first. If it fails, the generic decoder gets a second try on
            ' the same stream.
            If PictureFormat = PIC_FormatIcon Then
                ' Try to create the image as an Icon first
                ' Currently this code is never used, but is needed for futures 
                ' No "Image Version" variable are saving Icons at this time.
                Dim tMyIcon As Drawing.Icon = Nothing
                Try
                    tMyIcon = New Drawing.Icon(MyMemoryStream)
                    ' ToBitmap returns a separate Bitmap, so disposing the icon in Finally leaves
                    ' the returned image usable.
                    Return tMyIcon.ToBitmap()
                Catch ex As Exception
                    ' Reset the Memory Stream pointer otherwise the second call to Image.FromStream
                    ' below will fail.
                    tMyIcon = Nothing
                    ' Rewinds to the first byte after the header, not to the start of the array.
                    MyMemoryStream.Position = 0
                    Try
                        Return Drawing.Image.FromStream(MyMemoryStream)
                    Catch ex2 As Exception
                        ' Do nothing - will just end up failing to translate an Icon below
                        SalTrace.WriteLine("SalPicture", "BinaryToImage", "Unable to convert Byte Array to a Icon - Exception:  " + ex.Message, TraceLevel.Error)
                        ' Fall to bottom
                    End Try
                Finally
                    If tMyIcon IsNot Nothing Then
                        tMyIcon.Dispose()
                    End If
                End Try
            Else
                Try
                    ' Image.FromStream needs the stream open for the life of the returned image,
                    ' so the stream is not disposed here.
                    Return System.Drawing.Image.FromStream(MyMemoryStream)
                Catch ex As Exception
                    ' Do nothing - will just end up failing to translate an Icon below
                    SalTrace.WriteLine("SalPicture", "BinaryToImage", "Unable to convert Byte Array to a Image - Exception:  " + ex.Message, TraceLevel.Error)
                    ' Fall to bottom
                End Try
            End If


            Return Nothing

        End Function

        ''' <summary>
        ''' Encodes the image and returns the picture-format code through PictureFormat. MemoryBmp
        ''' and unrecognised formats are written as PNG. Returns Nothing if saving fails.
        ''' </summary>
        Public Shared Function ImageToBinary(ByVal MyImage As Image, _
                                               ByVal MyImageFormat As ImageFormat, _
                                               ByRef PictureFormat As Long) As Byte()

            Dim MyMemoryStream As New MemoryStream()

            ' ImageFormat.Equals compares the format GUIDs, so a new ImageFormat with a matching
            ' GUID also matches.
            If MyImageFormat.Equals(ImageFormat.Bmp) Then
                ' BMP Format
                PictureFormat = PIC_FormatBitmap
            ElseIf MyImageFormat.Equals(ImageFormat.MemoryBmp) Then
                ' MemoryBmp Format
                PictureFormat = PIC_ImageTypeNone
                ' Saving through here as a PNG.  This is done to eliminate an issue with the 
                ' classes. Both the Classes and SAL assume that callers first write the Image without checking to 
                ' determine if the format is supported.  Now, it is no harder to choose a Format that exists than it
                ' is to choose one that may not exist.  THat being the case Classes randomly chooses a format to save 
                ' Images.
                MyImageFormat = ImageFormat.Png
            ElseIf MyImageFormat.Equals(ImageFormat.Wmf) Then
                ' Wmf Format
                PictureFormat = PIC_FormatObject
            ElseIf MyImageFormat.Equals(ImageFormat.Jpeg) Then
                ' Jpeg Format
                PictureFormat = PIC_ImageTypeJPEG
            ElseIf MyImageFormat.Equals(ImageFormat.Gif) Then
                ' Gif Format
                PictureFormat = PIC_ImageTypeGIF
            ElseIf MyImageFormat.Equals(ImageFormat.Tiff) Then
                ' Tiff Format
                PictureFormat = PIC_ImageTypeTIFF
            ElseIf MyImageFormat.Equals(ImageFormat.Png) Then
                ' Png Format
                PictureFormat = PIC_ImageTypeNone
            Else
                ' An Unsupported Format, use PNG
                MyImageFormat = ImageFormat.Png
                ' An unrecognised format gets the same code (0) as a real PNG request, so callers
                ' cannot tell the two apart.
                PictureFormat = PIC_ImageTypeNone
                SalTrace.WriteLine("SalPicture", "ImageToBinary", "Unsupported ImageFormat used.", TraceLevel.Warning)
            End If

            Try
                MyImage.Save(MyMemoryStream, MyImageFormat)
                ' ToArray copies only the written bytes, so closing the stream in Finally does not
                ' affect the returned array.
                Dim MyByteArray() As Byte = MyMemoryStream.ToArray()
                Return MyByteArray
            Catch ex As Exception
                ' Unable to write Image to MemoryStream - What to do???
                SalTrace.WriteLine("SalPicture", "ImageToBinary", "Unable to convert Image to Byte Array - " + ex.Message, TraceLevel.Error)
                ' Finally still runs after this Return.
                Return Nothing
            Finally
                ' Close MyMemoryStream
                If MyMemoryStream IsNot Nothing Then
                    MyMemoryStream.Close()
                End If
            End Try

        End Function

    End Class
End Namespace
