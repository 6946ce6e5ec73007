Namespace Windows

''' <summary>
''' The data field of a form, base of the typed fields (string, number, date, binary). It is the
''' rich text box's field, with its formats, masks and ISalField members.
''' </summary>
Public Class SalTextBox
    Inherits SalRichTextBox

    ''' <summary>
    ''' The value of a binary field, which has no text of its own.
    ''' </summary>
    Protected m_TextBoxBinary As Byte()

    Public Overrides ReadOnly Property ControlType() As Long
        Get
            Return SalWindows.TYPE_DataField
        End Get
    End Property

    ''' <summary>
    ''' A long string field reports DT_LongString.
    ''' </summary>
    Public Property StringType() As Wpf.Emulation.StringType

    ''' <summary>
    ''' The picture while the format is FMT_Picture, otherwise the format's name without "FMT_".
    ''' Setting a name sets that format; any other text becomes the picture.
    ''' </summary>
    Public Property ExtendedFormat() As String
        Get
            If Format = SalFormat.Format.FMT_Picture Then Return Picture
            Return Format.ToString().Substring(4)
        End Get
        Set(ByVal value As String)
            Dim fmt As SalFormat.Format
            Dim pic As String = Nothing
            SalFormat.ToFomratEnum(value, fmt, pic)
            If fmt = SalFormat.Format.FMT_Picture Then
                Picture = pic
            Else
                Format = fmt
            End If
        End Set
    End Property
End Class

End Namespace
