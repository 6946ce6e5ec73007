Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.IO
Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows

''' <summary>
''' A picture control: shows an image given as bytes, a file or a resource, fitted to the box or
''' at its own size. SalPicGet*/SalPicSet* and the clipboard queries reach it through ISalPicture.
''' </summary>
Public Class SalPictureBox
    Inherits SalManagedControl
    Implements ISalPicture

    Private ReadOnly m_box As New Wpf.Emulation.PictureBox()
    Private m_description As String = ""
    Private m_format As Long = SalPicture.PIC_FormatBitmap

    Public Sub New()
        Me.Content = m_box
    End Sub

    Public Overrides ReadOnly Property ControlType() As Long
        Get
            Return SalWindows.TYPE_Picture
        End Get
    End Property

    ''' <summary>
    ''' Whether the user may paste or insert a picture into the control.
    ''' </summary>
    Public Property Editable() As Boolean

    ''' <summary>
    ''' The picture shown: a System.Drawing image, an image source or a path.
    ''' </summary>
    Public Property Image() As Object
        Get
            Return m_box.Image
        End Get
        Set(ByVal value As Object)
            m_box.Image = value
        End Set
    End Property

    ''' <summary>
    ''' Shows the image and keeps a description of it (its format and pixel size).
    ''' </summary>
    Private Function ShowImage(ByVal img As System.Drawing.Image, ByVal nFormat As Long) As Boolean
        Me.Image = img
        If img Is Nothing Then
            m_description = ""
            Return False
        End If
        m_format = nFormat
        m_description = String.Format("{0} {1}x{2}", img.RawFormat, img.Width, img.Height)
        Return True
    End Function

    Public Overrides Function ClearField() As Boolean
        Return PicClear()
    End Function

    Public Function PicClear() As Boolean Implements ISalPicture.PicClear
        Me.Image = Nothing
        m_description = ""
        Return True
    End Function

    Public Function PicSetBinary(ByVal nFormat As Long, ByVal bin1() As Byte) As Boolean Implements ISalPicture.PicSetBinary
        Return ShowImage(SalPicture.BinaryToImage(bin1, nFormat, False), nFormat)
    End Function

    ''' <summary>
    ''' A picture handle is the picture's resource number (SalResource).
    ''' </summary>
    Public Function PicSetBinary(ByVal nFormat As Long, ByVal nHandle As Integer) As Boolean
        Return PicSet(SalResource.GetResource(nHandle), nFormat)
    End Function

    Public Function PicGetBinary(ByVal nFormat As Long, ByRef bin1() As Byte) As Boolean Implements ISalPicture.PicGetBinary
        Dim img As System.Drawing.Image = TryCast(Me.Image, System.Drawing.Image)
        If img Is Nothing Then Return False
        Dim format As Long
        bin1 = SalPicture.ImageToBinary(img, img.RawFormat, format)
        Return bin1 IsNot Nothing
    End Function

    Public Function PicSetFile(ByVal strFileName As String) As Boolean Implements ISalPicture.PicSetFile
        If Not File.Exists(strFileName) Then Return False
        Return PicSetBinary(SalPicture.PIC_FormatObject, File.ReadAllBytes(strFileName))
    End Function

    Public Function PicGetDescription(ByRef strDesc As String, ByVal intMaxLen As Long) As Long Implements ISalPicture.PicGetDescription
        strDesc = Strings.Left(m_description, CInt(Math.Max(intMaxLen, 0)))
        Return strDesc.Length
    End Function

    Public Function PicGetString(ByVal intFormat As Long, ByRef strPict As Byte()) As Long Implements ISalPicture.PicGetString
        If Not PicGetBinary(intFormat, strPict) Then Return 0
        Return strPict.Length
    End Function

    Public Function PicGetString(ByVal intFormat As Long, ByRef strPict As String) As Long Implements ISalPicture.PicGetString
        Dim bytes() As Byte = Nothing
        If Not PicGetBinary(intFormat, bytes) Then Return 0
        strPict = System.Text.Encoding.GetEncoding("ISO-8859-1").GetString(bytes)
        Return bytes.Length
    End Function

    Public Function PicSetString(ByVal intFormat As Long, ByVal strPicture As String) As Boolean Implements ISalPicture.PicSetString
        Return PicSetBinary(intFormat, System.Text.Encoding.GetEncoding("ISO-8859-1").GetBytes(strPicture))
    End Function

    Public Function PicSetString(ByVal intFormat As Long, ByVal strPicture As Byte()) As Boolean Implements ISalPicture.PicSetString
        Return PicSetBinary(intFormat, strPicture)
    End Function

    ''' <summary>
    ''' picResource is an image, image bytes or a resource name of SalResource.
    ''' </summary>
    Public Function PicSet(ByVal picResource As Object, ByVal intFormat As Long) As Boolean Implements ISalPicture.PicSet
        If TypeOf picResource Is System.Drawing.Image Then Return ShowImage(DirectCast(picResource, System.Drawing.Image), intFormat)
        If TypeOf picResource Is Byte() Then Return PicSetBinary(intFormat, DirectCast(picResource, Byte()))
        If TypeOf picResource Is String Then Return PicSet(SalResource.GetObjectAsImage(CStr(picResource), Nothing), intFormat)
        If picResource Is Nothing Then Return False
        Me.Image = picResource
        Return True
    End Function

    ''' <summary>
    ''' PIC_FitSizeToFit and PIC_FitBestFit fit the image to the box; PIC_FitScale shows it at its
    ''' own size.
    ''' </summary>
    Public Function PicSetFit(ByVal intFit As Long, ByVal intScaleWidth As Long, ByVal intScaleHeight As Long) As Boolean Implements ISalPicture.PicSetFit
        m_box.ScaleToSize = (intFit <> SalPicture.PIC_FitScale)
        m_box.DoScaleToSize()
        Return True
    End Function

    Public Function PicGetImage(ByRef strImageBytes As String, ByRef intType As Long) As Long Implements ISalPicture.PicGetImage
        intType = m_format
        Return PicGetString(m_format, strImageBytes)
    End Function

    Public Function PicGetImage(ByRef strImageBytes As Byte(), ByRef intType As Long) As Long Implements ISalPicture.PicGetImage
        intType = m_format
        Return PicGetString(m_format, strImageBytes)
    End Function

    Public Function PicSetImage(ByRef strImageBytes As Byte(), ByVal intType As Long) As Boolean Implements ISalPicture.PicSetImage
        Return PicSetBinary(intType, strImageBytes)
    End Function

End Class

End Namespace
