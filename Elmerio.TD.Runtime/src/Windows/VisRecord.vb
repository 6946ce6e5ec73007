' Represents one entry of the emulated list box. It stores the raw text and an integer value, and
' displays the text with each tab widened according to the list's tab stops. It can carry a normal
' and a selected picture, which ImageIndex and SelectedImageIndex fetch through SalResource. On
' the first picture found, the displayed text is wrapped in a horizontal panel after the two
' images. OnSelected and OnUnselected swap which image is visible, and CompareTo sorts entries by
' the raw text, not the widened one.
Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports Bitmap = System.Drawing.Bitmap

Namespace Windows

    Public Class VisRecord
        Inherits SortableListBoxItem

        Private m_text As String
        Private m_intValue As Integer
        Private m_ImageIndex As Integer = -1
        Private m_SelectedImageIndex As Integer = -1
        Private m_image As Image
        Private m_selectedImage As Image

        ''' <summary>
        ''' list.TabStops is read only when usetabs is True, but list.FontUnderline is read in every
        ''' case, so list must not be Nothing.
        ''' </summary>
        Public Sub New(list As SalListBox, text As String, intValue As Integer, usetabs As Boolean)
            Dim newtext As String
            If usetabs Then

                Dim sb As New StringBuilder()
                Dim i As Integer = 0
                Dim tabStops = list.TabStops

                ' Without tab stops, the text is displayed unchanged, tabs included.
                If tabStops Is Nothing OrElse tabStops.Count = 0 Then
                    newtext = text
                Else
                    ' Tabs are matched to stops in order, so the n-th tab uses the n-th stop.
                    ' Example: "A<tab>B<tab>C<tab>D" with stop values 3 and 1 gives A, three tabs,
                    ' B, one tab, C, one tab, D. The third tab has no stop and stays single.
                    For charCount As Integer = 0 To text.Length - 1 Step 1

                        Dim c = text(charCount)
                        If c = ControlChars.Tab Then
                            If i < tabStops.Count Then
                                ' The stop's Value is a repeat count of tab characters, not a
                                ' position. A value of 0 or less removes the tab, because the
                                ' inner loop then runs zero times.
                                Dim spaceCount = Convert.ToInt32(tabStops(i).Value)
                                For j As Integer = 0 To spaceCount - 1 Step 1
                                    sb.Append(ControlChars.Tab)
                                Next
                            Else
                                sb.Append(ControlChars.Tab)
                            End If

                            ' The stop counter advances for every tab, including tabs past the
                            ' last stop.
                            i += 1
                        Else
                            sb.Append(text(charCount))
                        End If
                    Next
                    newtext = sb.ToString()

                End If

            Else
                ' Just add to listbox with no tabs
                newtext = text
            End If

            ' Decorated fonts need a TextBlock that Utils.ApplyTextDecorations can style;
            ' otherwise the widened string is the content.
            If list.FontUnderline OrElse list.FontStrikethrough Then
                Dim block As New TextBlock()
                block.Text = newtext
                If list IsNot Nothing Then
                    Utils.ApplyTextDecorations(list, block)
                End If
                Content = block
            Else
                Content = newtext
            End If

            ' m_text keeps the original text, so Text, ToString and CompareTo see single tabs
            ' while the display shows the widened ones.
            m_text = text
            m_intValue = intValue
        End Sub

        Friend Property ImageIndex() As Integer
            Get
                Return Me.m_ImageIndex
            End Get
            Set(ByVal value As Integer)
                Me.m_ImageIndex = value
                Dim picture = CType(SalResource.GetResource(value), Bitmap)

                ' A Nothing picture collapses any existing image and clears its source, but the
                ' panel stays.
                If picture Is Nothing Then
                    If Me.m_image IsNot Nothing Then
                        Me.m_image.Source = Nothing
                        Me.m_image.Visibility = Visibility.Collapsed
                    End If
                Else
                    If Me.m_image Is Nothing Then
                        Dim wpfContent As New StackPanel()
                        Dim wpfText As TextBlock

                        ' The panel's text comes from the current Content, which is the widened
                        ' text, not m_text.
                        If TypeOf (MyBase.Content) Is String Then
                            wpfText = New TextBlock()
                            wpfText.Text = CStr(Content)
                        Else
                            wpfText = CType(Content, TextBlock)
                        End If

                        Me.m_image = New Image()
                        Me.m_selectedImage = New Image()

                        ' Content must be cleared before the TextBlock joins the panel because a
                        ' WPF element may have only one logical parent.
                        MyBase.Content = Nothing

                        wpfContent.Orientation = Orientation.Horizontal
                        wpfContent.Children.Add(m_image)
                        wpfContent.Children.Add(m_selectedImage)

                        wpfContent.Children.Add(wpfText)
                        MyBase.Content = wpfContent
                    End If

                    Me.m_image.Source = Utils.GetImageSource(picture)

                    ' The normal image is hidden while the entry is selected; OnUnselected
                    ' restores it later.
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
                    ' Both images are created together, so testing m_image covers m_selectedImage
                    ' too, whichever setter runs first.
                    If Me.m_image Is Nothing Then
                        Dim wpfContent As New StackPanel()
                        Dim wpfText As TextBlock

                        If TypeOf (MyBase.Content) Is String Then
                            wpfText = New TextBlock()
                            wpfText.Text = CStr(MyBase.Content)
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

                    ' The selected image is visible only while the entry is selected.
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
                ' The selected image appears only if it has a source; the normal image is
                ' collapsed either way.
                If m_selectedImage.Source IsNot Nothing Then
                    m_selectedImage.Visibility = Visibility.Visible
                End If
                m_image.Visibility = Visibility.Collapsed
            End If
        End Sub

        Protected Overrides Sub OnUnselected(e As RoutedEventArgs)
            MyBase.OnUnselected(e)

            If m_image IsNot Nothing Then
                ' The normal image is restored only when it has a source, and the selected image
                ' is always collapsed.
                If m_image.Source IsNot Nothing Then
                    m_image.Visibility = Visibility.Visible
                End If
                m_selectedImage.Visibility = Visibility.Collapsed
            End If
        End Sub
#Region "Properties"

        ''' <summary>
        ''' The setter changes only the stored text; the displayed, tab-widened content keeps its
        ''' value from construction.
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
            ' Returning -1 puts Nothing after every entry.
            If obj Is Nothing Then
                Return -1
            Else
                ' CType throws InvalidCastException if obj is not a VisRecord; the comparison
                ' itself is the culture-sensitive String.CompareTo.
                Dim list As VisRecord = CType(obj, VisRecord)

                Return m_text.CompareTo(list.m_text)
            End If
        End Function
#End Region

    End Class
End Namespace
