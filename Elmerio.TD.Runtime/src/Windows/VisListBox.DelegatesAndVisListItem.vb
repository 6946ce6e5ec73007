' Extends the emulated list box with color items and image-state upkeep, and defines VisListItem,
' the item that AddColor and AddColorValue place in the list. Both add methods work only when the
' list's behavior type is Color. They strip four flag bits from the color value, logging a warning
' for each one found, convert the rest to a drawing color, and append a new VisListItem, returning
' its index or -1. VisListItem builds its visual content once, in its constructor, as a horizontal
' StackPanel holding an optional image or a check or radio control followed by a label; its list
' type decides which child SetChecked touches. Radio items keep a single item checked by
' unchecking their siblings through the parent list.
Option Explicit On

Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports System.Windows
Imports System.Windows.Controls
Imports System.Drawing

Namespace Windows

Partial Public Class VisListBox
    Inherits Wpf.Emulation.ListBox
    Implements ISalList, IMessageable


#Region "Types Properties And Variables"

    ''' <summary>
    ''' Used here as the bit that marks an item disabled: the color-add methods test it, clear it
    ''' from the color value and log that the flag is unsupported.
    ''' </summary>
    Public Const LBS_DragSelect As Long = 16777216

    ''' <summary>
    ''' Every delegate below has the same shape, a Sub taking one WindowsMsgEventArgs, so handlers
    ''' differ only in the delegate type they are declared with.
    ''' </summary>
    Public Delegate Sub ActivateFormEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub AnyEditEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub AppExitEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub AppStartupEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub CaptionDoubleClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub ClickedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub CloseFormEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub ColumnSelectClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub ContextMenuClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub CornerClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub CornerDoubleClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub CountRowsEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub CreateCompleteEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub CreateEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub DestroyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub DoubleClickedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub DropDownEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub DropFilesEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub EndCellTabEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub FetchDoneEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub FetchRowDoneEventHandler(ByVal WindowsMsgargs As WindowsMsgEventArgs)
    Public Delegate Sub FetchRowEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub FieldEditEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub HelpEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub KillFocusEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub PrintEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub ReportFetchInitEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub ReportFetchNextEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub ReportFinishEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub ReportNotifyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub ReportStartEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub RowHeaderClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub RowHeaderDoubleClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub RowSetContextEventHandler(ByVal WindowsMsgargs As WindowsMsgEventArgs)
    Public Delegate Sub RowValidateEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub ScrollBarEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub SetFocusEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub SqlErrorEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub TimerEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub UserEventEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub ValidateEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub WMKeyUpEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub WMMouseMoveEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Delegate Sub WMRButtonDownEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
#End Region


#Region "Sal List Stuff"

    ''' <summary>
    ''' Adds a text item drawn in the given color and returns the index that Items.Add reports. It
    ''' returns -1 when the list is not a color list, or when anything throws, in which case the
    ''' exception message is traced as an error. The item is always appended, never inserted. Flag
    ''' bits carried on the color are cleared one at a time before conversion; for example, 16777216
    ''' + 255 = 16777471 has the LBS_DragSelect bit set, so it becomes 255 and one warning is
    ''' written.
    ''' </summary>
    Public Function AddColor(ByVal sText As String, ByVal nColor As Long) As Long
        Try
            Dim newItem As VisListItem

            If mBehaviorType = VisListType.Color Then
                ' Each check tests the full bit mask and clears it with And Not, so the remaining
                ' bits reach the color conversion untouched; a value with several flags set gets
                ' one warning per flag.
                If (nColor And LBS_DragSelect) = LBS_DragSelect Then
                    nColor = nColor And (Not LBS_DragSelect)
                    SalTrace.WriteLine("VisListBox", "AddColor", "The flag ITEM_IsDisabled is not implemented.", TraceLevel.Warning)
                End If
                If (nColor And 134217728L) = 134217728L Then
                    nColor = nColor And (Not 134217728L)
                    SalTrace.WriteLine("VisListBox", "AddColor", "The flag ITEM_IsFocus is not implemented.", TraceLevel.Warning)
                End If
                If (nColor And 268435456L) = 268435456L Then
                    nColor = nColor And (Not 268435456L)
                    SalTrace.WriteLine("VisListBox", "AddColor", "The flag ITEM_IsFrame is not implemented.", TraceLevel.Warning)
                End If
                If (nColor And LBS_NoAutoResize) = LBS_NoAutoResize Then
                    nColor = nColor And (Not LBS_NoAutoResize)
                    SalTrace.WriteLine("VisListBox", "AddColor", "The flag ITEM_IsSelected is not implemented.", TraceLevel.Warning)
                End If

                ' SalColorToDotNetColor receives COLOR_IndexWindowText as a second argument
                ' alongside the cleaned value; the resulting color becomes the label's foreground
                ' in the VisListItem constructor.
                newItem = New VisListItem(sText, SalWindows.SalColorToDotNetColor(nColor, SalWindows.COLOR_IndexWindowText))
                ' Cast to the WPF ItemsControl so that base's Items collection is used; Add
                ' returns the new item's zero-based position.
                AddColor = DirectCast(Me, System.Windows.Controls.ItemsControl).Items.Add(newItem)
            Else
                AddColor = -1
            End If
        Catch ex As Exception
            SalTrace.WriteLine("VisListBox", "AddColor", ex.Message, TraceLevel.Error)
            AddColor = -1
        End Try
    End Function

    ''' <summary>
    ''' Follows the same steps and return rules as AddColor, except that the new item's Value is set
    ''' to nValue before it is added, so the number can be read back from the item later.
    ''' </summary>
    Public Function AddColorValue(ByVal sText As String, _
                                  ByVal nColor As Long, _
                                  ByVal nValue As Long) As Long
        Try
            Dim newItem As VisListItem

            If mBehaviorType = VisListType.Color Then
                If (nColor And LBS_DragSelect) = LBS_DragSelect Then
                    nColor = nColor And (Not LBS_DragSelect)
                    SalTrace.WriteLine("VisListBox", "AddColorValue", "The flag ITEM_IsDisabled is not implemented.", TraceLevel.Warning)
                End If
                If (nColor And 134217728L) = 134217728L Then
                    nColor = nColor And (Not 134217728L)
                    SalTrace.WriteLine("VisListBox", "AddColorValue", "The flag ITEM_IsFocus is not implemented.", TraceLevel.Warning)
                End If
                If (nColor And 268435456L) = 268435456L Then
                    nColor = nColor And (Not 268435456L)
                    SalTrace.WriteLine("VisListBox", "AddColorValue", "The flag ITEM_IsFrame is not implemented.", TraceLevel.Warning)
                End If
                If (nColor And LBS_NoAutoResize) = LBS_NoAutoResize Then
                    nColor = nColor And (Not LBS_NoAutoResize)
                    SalTrace.WriteLine("VisListBox", "AddColorValue", "The flag ITEM_IsSelected is not implemented.", TraceLevel.Warning)
                End If

                newItem = New VisListItem(sText, SalWindows.SalColorToDotNetColor(nColor, SalWindows.COLOR_IndexWindowText))
                newItem.Value = nValue
                AddColorValue = DirectCast(Me, System.Windows.Controls.ItemsControl).Items.Add(newItem)
            Else
                AddColorValue = -1
            End If
        Catch ex As Exception
            SalTrace.WriteLine("VisListBox", "AddColorValue", ex.Message, TraceLevel.Error)
            AddColorValue = -1
        End Try
    End Function

    ''' <summary>
    ''' Keeps each item's image index in step with its selection, treating an even index as the
    ''' normal image and the next odd index as its selected form. For example, an unselected item at
    ''' index 5 drops to 4, a selected item at 4 rises to 5, and items that already match are left
    ''' alone. The loop casts every entry to Wpf.Emulation.ListViewItem. An entry of another type
    ''' throws, which is caught and traced as a warning; earlier items stay updated and later ones
    ''' are left untouched.
    ''' </summary>
    Private Sub UpdateImages()
        Dim objItem As Wpf.Emulation.ListViewItem
        Dim CurrentImageIndex As Int32
        Try
            'adjust item images
            For Each objItem In DirectCast(Me, System.Windows.Controls.ItemsControl).Items
                CurrentImageIndex = objItem.ImageIndex
                If objItem.Selected = False Then
                    If CurrentImageIndex Mod 2 = 1 Then
                        'deselect old image
                        objItem.ImageIndex = CurrentImageIndex - 1
                    End If
                Else
                    If CurrentImageIndex Mod 2 = 0 Then
                        'Select new image
                        objItem.ImageIndex = CurrentImageIndex + 1
                    End If
                End If
            Next
        Catch ex As Exception
            SalTrace.WriteLine("VisListBox", "UpdateImages Procedure", _
                               "Exception occurred:  " & ex.Message, TraceLevel.Warning)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Item kinds: each VisListItem constructor fixes one of these, and AddColor and AddColorValue
    ''' require the list's behavior type to be Color.
    ''' </summary>
    Public Enum VisListType
        Picture
        Radiobutton
        Checkbox
        Color
    End Enum

End Class


''' <summary>
''' List entry whose content is built once in its constructor. Every constructor creates the label
''' that carries the text, so Text and SetColor work for all kinds, while the check and radio
''' controls exist only for their own kinds.
''' </summary>
Public Class VisListItem
    Inherits System.Windows.Controls.ListBoxItem

    ''' <summary>
    ''' Set only by the constructors; SetChecked reads it to decide which child control exists.
    ''' </summary>
    Private mListType As VisListBox.VisListType
    Private mChildLabel As System.Windows.Controls.Label
    Private mChildCheckbox As System.Windows.Controls.CheckBox

    ''' <summary>
    ''' Declared WithEvents so that mChildRadio_Checked runs when the radio button becomes checked;
    ''' it stays Nothing for non-radio items.
    ''' </summary>
    Private WithEvents mChildRadio As System.Windows.Controls.RadioButton

    ''' <summary>
    ''' Caller-defined number stored with the item, set by AddColorValue; it defaults to 0.
    ''' </summary>
    Private mDataValue As Long

    ''' <summary>
    ''' The pictures a picture item was made with, which VisListBox.GetPicture hands back.
    ''' </summary>
    Friend ReadOnly NormalPicture, SelectPicture As System.Drawing.Bitmap

    ''' <summary>
    ''' Picture item: only deselectedImage is drawn, to the left of the label, and it is skipped
    ''' when Nothing. selectedImage is only kept in SelectPicture, so the item's visual does not
    ''' change on selection here.
    ''' </summary>
    Public Sub New(ByVal caption As String, _
                   ByVal selectedImage As System.Drawing.Bitmap, _
                   ByVal deselectedImage As System.Drawing.Bitmap)

        MyBase.new()
        NormalPicture = deselectedImage
        SelectPicture = selectedImage

        Dim newContainer As New System.Windows.Controls.StackPanel
        Dim newPic As Controls.Image


        mListType = VisListBox.VisListType.Picture
        newContainer.Orientation = Controls.Orientation.Horizontal

        If Not deselectedImage Is Nothing Then
            newPic = New Controls.Image
            SetImage(newPic, deselectedImage)
            newContainer.Children.Add(newPic)
        End If

        mChildLabel = New Controls.Label
        mChildLabel.Content = caption
        newContainer.Children.Add(mChildLabel)

        Me.Content = newContainer
    End Sub

    ''' <summary>
    ''' Check or radio item: isCheckBox True builds a CheckBox and False a RadioButton, placed
    ''' before the caption label.
    ''' </summary>
    Public Sub New(ByVal caption As String, ByVal isCheckBox As Boolean)
        MyBase.new()

        If isCheckBox Then
            mListType = VisListBox.VisListType.Checkbox
        Else
            mListType = VisListBox.VisListType.Radiobutton
        End If

        Dim newContainer As New System.Windows.Controls.StackPanel
        newContainer.Orientation = Controls.Orientation.Horizontal

        If isCheckBox Then
            mChildCheckbox = New System.Windows.Controls.CheckBox
            newContainer.Children.Add(mChildCheckbox)
        Else
            mChildRadio = New System.Windows.Controls.RadioButton
            newContainer.Children.Add(mChildRadio)
        End If

        mChildLabel = New System.Windows.Controls.Label
        mChildLabel.Content = caption
        newContainer.Children.Add(mChildLabel)

        Me.Content = newContainer
    End Sub

    ''' <summary>
    ''' Color item: it has no image or toggle, only the caption label with its foreground set to
    ''' itemColor, alpha included.
    ''' </summary>
    Public Sub New(ByVal caption As String, ByVal itemColor As System.Drawing.Color)
        MyBase.new()

        Dim newContainer As New System.Windows.Controls.StackPanel

        mListType = VisListBox.VisListType.Color
        newContainer.Orientation = Controls.Orientation.Horizontal

        mChildLabel = New System.Windows.Controls.Label

        mChildLabel.Content = caption
        mChildLabel.Foreground = New System.Windows.Media.SolidColorBrush(ToWPFColor(itemColor))

        newContainer.Children.Add(mChildLabel)

        Me.Content = newContainer
    End Sub

    Public Property Text() As String
        Get
            ' Applies CStr to the label content; since every constructor stores a string caption
            ' there, this returns what was passed in or last set.
            Return CStr(mChildLabel.Content)
        End Get
        Set(ByVal value As String)
            mChildLabel.Content = value
        End Set
    End Property

    Public Property Value() As Long
        Get
            Return mDataValue
        End Get
        Set(ByVal value As Long)
            mDataValue = value
        End Set
    End Property

    Public Sub SetColor(ByVal newColor As System.Drawing.Color)
        ' Replaces the label brush; this works for any item kind because every kind has a label.
        Me.mChildLabel.Foreground = New System.Windows.Media.SolidColorBrush(ToWPFColor(newColor))
    End Sub

    Public Sub SetChecked(ByVal newVal As Boolean)
        ' Does nothing for picture and color items, which have neither control.
        If Me.mListType = VisListBox.VisListType.Checkbox Then
            mChildCheckbox.IsChecked = newVal
        ElseIf Me.mListType = VisListBox.VisListType.Radiobutton Then
            mChildRadio.IsChecked = newVal
        End If
    End Sub

    ''' <summary>
    ''' Bridges a System.Drawing bitmap to WPF: the bitmap goes through Utils.AddTransparencyColor,
    ''' is encoded as PNG into a memory stream, and is decoded by a BitmapImage.
    ''' </summary>
    Private Sub SetImage(ByVal img As System.Windows.Controls.Image, ByVal newPic As System.Drawing.Bitmap)
        Dim picStream As New System.IO.MemoryStream
        Dim bi As Media.Imaging.BitmapImage
        Dim transparentColor As System.Drawing.Color

        Utils.AddTransparencyColor(newPic, transparentColor)
        newPic.Save(picStream, System.Drawing.Imaging.ImageFormat.Png)
        ' Rewinds the stream after Save, which leaves the position at the end; without this the
        ' BitmapImage would find no data to read.
        picStream.Position = 0

        bi = New Media.Imaging.BitmapImage
        bi.BeginInit()
        bi.StreamSource = picStream
        bi.EndInit()
        img.Source = bi
    End Sub

    Private Function ToWPFColor(ByVal originalColor As System.Drawing.Color) As Media.Color
        Return Media.Color.FromArgb(originalColor.A, originalColor.R, originalColor.G, originalColor.B)
    End Function

    ''' <summary>
    ''' Emulates one radio group across the whole list. Each radio button sits in its own
    ''' StackPanel, and WPF groups radio buttons without a GroupName by their parent, so they would
    ''' not exclude each other on their own. Setting the others to False raises Unchecked, not
    ''' Checked, so this handler does not run again for them.
    ''' </summary>
    Private Sub mChildRadio_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles mChildRadio.Checked
        Dim CurrentItem As VisListItem

        If Me.mChildRadio.IsChecked = True Then
            'Uncheck everyone else.  
            If Me.Parent Is Nothing Then Exit Sub
            ' The parent is cast to VisListBox and every entry to VisListItem, so this relies on
            ' the list holding only VisListItem entries.
            For Each CurrentItem In DirectCast(CType(Me.Parent, VisListBox), System.Windows.Controls.ItemsControl).Items
                'If it is not me, uncheck.  
                If Not CurrentItem Is Me Then
                    CurrentItem.SetChecked(False)
                End If
            Next
        End If
    End Sub

End Class


End Namespace
