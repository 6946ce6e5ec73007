' Holds one entry for a drive combo box, pairing display text with an image index; ToString
' returns the text.
Option Strict On
Option Explicit On
Option Compare Binary
Imports Elmerio.TD.Runtime.Database

Namespace Windows
    ''' <summary>
    ''' Being a Structure, each item is copied on assignment, so changing Text or ImageIndex on a
    ''' copy leaves the stored item unchanged.
    ''' </summary>
    Structure SalDriveComboBoxItem
        Friend Sub New(ByVal sText As String, ByVal imageIndex As Integer)
            m_text = sText
            m_imageIndex = imageIndex
        End Sub

        Friend Sub New(ByVal sText As String)
            ' When no image is given, the image index is set to -1.
            Me.New(sText, -1)
        End Sub

        Friend Property Text() As String
            Get
                Return m_text
            End Get
            Set(ByVal value As String)
                m_text = value
            End Set
        End Property
        Private m_text As String

        Friend Property ImageIndex() As Integer
            Get
                Return m_imageIndex
            End Get
            Set(ByVal value As Integer)
                m_imageIndex = value
            End Set
        End Property
        Private m_imageIndex As Integer

        ''' <summary>
        ''' An item created with the default constructor returns Nothing here, because m_text was
        ''' never set.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return m_text
        End Function
    End Structure
End Namespace
