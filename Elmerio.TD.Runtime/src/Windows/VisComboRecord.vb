' Represents one entry of the emulated combo box, holding its display text, an integer value and
' up to two pictures that swap when the entry is selected. The constructor sets the content to
' plain text, or to a decorated TextBlock when the combo's font is underlined or struck through.
' Setting ImageIndex or SelectedImageIndex looks the picture up in SalResource. The first time a
' picture is found, the content is rebuilt as a horizontal panel of normal image, selected image
' and text. OnSelected and OnUnselected then toggle which image is visible, and CompareTo orders
' entries by their text.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports Bitmap = System.Drawing.Bitmap


Namespace Windows

    Public Class VisComboRecord
        Inherits SortableComboBoxItem

        Private m_text As String
        Private m_intValue As Integer
        ''' <summary>
        ''' Both indexes start at -1 and only record the last value assigned; what is shown depends
        ''' on whether SalResource returned a picture.
        ''' </summary>
        Private m_ImageIndex As Integer = -1
        Private m_SelectedImageIndex As Integer = -1
        ''' <summary>
        ''' The two images are always created in the same step, so code that finds m_image set also
        ''' relies on m_selectedImage being set.
        ''' </summary>
        Private m_image As Image
        Private m_selectedImage As Image

        Public Sub New(combo As Elmerio.TD.Runtime.Wpf.Emulation.ComboBox, text As String, intValue As Integer)
            ' The base receives True only when the combo's style is ddList.
            MyBase.New(combo.DropDownStyle = ComboBoxStyle.ddList)

            ' Underline or strikethrough needs a TextBlock that Utils.ApplyTextDecorations can
            ' style; otherwise the raw string itself becomes the content.
            If combo.FontUnderline OrElse combo.FontStrikethrough Then
                Dim block As New TextBlock()
                block.Text = text
                Utils.ApplyTextDecorations(combo, block)
                MyBase.Content = block
            Else
                MyBase.Content = text
            End If
            m_text = text
            m_intValue = intValue
        End Sub

        Friend Property ImageIndex() As Integer
            Get
                Return Me.m_ImageIndex
            End Get
            Set(ByVal value As Integer)
                Me.m_ImageIndex = value
                ' A Nothing picture, for example for an index with no resource, hides any existing
                ' image but leaves the panel in place.
                Dim picture = CType(SalResource.GetResource(value), Bitmap)

                If picture Is Nothing Then
                    If Me.m_image IsNot Nothing Then
                        Me.m_image.Source = Nothing
                        Me.m_image.Visibility = Visibility.Collapsed
                    End If
                Else
                    ' The panel is built once, and later calls only change image sources. While
                    ' the content is still a string, the text is taken from m_text, so a Text
                    ' value set after construction appears here.
                    If Me.m_image Is Nothing Then
                        Dim wpfContent As New StackPanel()
                        Dim wpfText As TextBlock

                        If TypeOf (MyBase.Content) Is String Then
                            wpfText = New TextBlock()
                            wpfText.Text = m_text
                        Else
                            wpfText = CType(MyBase.Content, TextBlock)
                        End If

                        Me.m_image = New Image()
                        Me.m_selectedImage = New Image()

                        ' Content is cleared before the TextBlock is added to the panel because a
                        ' WPF element can have only one logical parent.
                        MyBase.Content = Nothing

                        wpfContent.Orientation = Orientation.Horizontal
                        wpfContent.Children.Add(m_image)
                        wpfContent.Children.Add(m_selectedImage)

                        wpfContent.Children.Add(wpfText)
                        MyBase.Content = wpfContent
                    End If

                    Me.m_image.Source = Utils.GetImageSource(picture)

                    ' The normal image shows only while unselected, so setting an index on the
                    ' currently selected entry keeps it collapsed until OnUnselected runs.
                    If MyBase.IsSelected Then
                        Me.m_image.Visibility = Visibility.Collapsed
                    Else
                        Me.m_image.Visibility = Visibility.Visible
                    End If
                End If
            End Set
        End Property

        Friend Property SelectedImageIndex() As Integer
            Get
                Return Me.m_SelectedImageIndex
            End Get
            Set(ByVal value As Integer)

                Me.m_SelectedImageIndex = value
                Dim picture = CType(SalResource.GetResource(value), Bitmap)

                If picture Is Nothing Then
                    If Me.m_selectedImage IsNot Nothing Then
                        Me.m_selectedImage.Source = Nothing
                        Me.m_selectedImage.Visibility = Visibility.Collapsed
                    End If
                Else
                    ' Testing m_image also covers m_selectedImage because both are created
                    ' together, so either setter may be the one that builds the panel.
                    If Me.m_image Is Nothing Then
                        Dim wpfContent As New StackPanel()
                        Dim wpfText As TextBlock

                        If TypeOf (MyBase.Content) Is String Then
                            wpfText = New TextBlock()
                            wpfText.Text = Me.m_text
                        Else
                            wpfText = CType(MyBase.Content, TextBlock)
                        End If

                        Me.m_image = New Image()
                        Me.m_selectedImage = New Image()

                        MyBase.Content = Nothing

                        wpfContent.Orientation = Orientation.Horizontal
                        wpfContent.Children.Add(m_image)
                        wpfContent.Children.Add(m_selectedImage)

                        wpfContent.Children.Add(wpfText)
                        MyBase.Content = wpfContent

                    End If

                    Me.m_selectedImage.Source = Utils.GetImageSource(picture)

                    ' The selected image follows the reverse rule: it is visible only while the
                    ' entry is selected.
                    If MyBase.IsSelected Then
                        Me.m_selectedImage.Visibility = Visibility.Visible
                    Else
                        Me.m_selectedImage.Visibility = Visibility.Collapsed
                    End If

                End If

            End Set
        End Property

        Protected Overrides Sub OnSelected(e As RoutedEventArgs)
            MyBase.OnSelected(e)

            If m_image IsNot Nothing Then
                ' The selected image is shown only if it has a source, while the normal image is
                ' collapsed regardless. An entry without a selected picture therefore shows no
                ' image while selected.
                If m_selectedImage.Source IsNot Nothing Then
                    m_selectedImage.Visibility = Visibility.Visible
                End If
                m_image.Visibility = Visibility.Collapsed
            End If
        End Sub

        Protected Overrides Sub OnUnselected(e As RoutedEventArgs)
            MyBase.OnUnselected(e)

            If m_image IsNot Nothing Then
                If m_image.Source IsNot Nothing Then
                    m_image.Visibility = Visibility.Visible
                End If
                m_selectedImage.Visibility = Visibility.Collapsed
            End If
        End Sub
#Region "Properties"

        ''' <summary>
        ''' Changes only the stored text used by ToString and CompareTo; the displayed content is
        ''' not updated.
        ''' </summary>
        Public Property Text() As String
            Get
                Return m_text
            End Get
            Set(ByVal value As String)
                m_text = value
            End Set
        End Property

        Public Property IntValue() As Integer
            Get
                Return m_intValue
            End Get
            Set(ByVal value As Integer)
                m_intValue = value
            End Set
        End Property
#End Region

#Region "Overrides"
        Public Overrides Function ToString() As String
            Return m_text
        End Function

        Public Overrides Function CompareTo(obj As Object) As Integer
            ' Returning -1 places this entry before a Nothing argument, so Nothing sorts after
            ' every entry.
            If obj Is Nothing Then
                Return -1
            Else
                ' CType throws InvalidCastException if obj is not a VisComboRecord; the comparison
                ' itself is the culture-sensitive String.CompareTo.
                Dim list As VisComboRecord = CType(obj, VisComboRecord)

                Return m_text.CompareTo(list.m_text)
            End If
        End Function
#End Region

    End Class
End Namespace
