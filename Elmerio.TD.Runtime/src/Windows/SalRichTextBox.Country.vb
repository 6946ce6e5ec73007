Imports System.ComponentModel

Namespace Windows
Partial Public Class SalRichTextBox

    ''' <summary>
    ''' The country whose conventions the field formats and parses numbers and dates with.
    ''' </summary>
    Public Property Country() As SalFormat.Country

    ''' <summary>
    ''' Set by a leading "^" in the input mask: the text read back keeps its mask literals.
    ''' </summary>
    <Browsable(False)>
    Public Property KeepMaskLocal() As Boolean

    ''' <summary>
    ''' The label shown beside the control.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    Public Property Label() As Wpf.Emulation.Label
        Get
            Return m_lblMyLabel
        End Get
        Set(ByVal value As Wpf.Emulation.Label)
            m_lblMyLabel = value
        End Set
    End Property

    ''' <summary>
    ''' The status bar text shown while the field has the focus.
    ''' </summary>
    Private ReadOnly Property m_strStatusText() As String
        Get
            Return Me.StatusText
        End Get
    End Property

End Class
End Namespace
