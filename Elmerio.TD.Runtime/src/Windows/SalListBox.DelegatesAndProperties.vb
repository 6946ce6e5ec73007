' Extends an emulated WPF list box with delegate types for window-message events, and with
' properties that store a value in a backing field and often mirror it onto the base control.
' Items are held as VisRecord objects: AddItem wraps every added value in one with value 0, and
' VisListSetValue swaps the record at an index to change its number while keeping its text.
' SalFontNameListBox builds on this, refilling itself with sorted installed font-family names each
' time it loads and reporting the selected name.
Imports Elmerio.TD.Runtime.Common.Collections
Imports Elmerio.TD.Runtime.SalSystem.Windows.Forms.Utilities
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports System.Linq
Imports System.IO.Path
Imports System.Windows
Imports System.Windows.Controls
Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Drawing
Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows

	Partial Public Class SalListBox
		Inherits Wpf.Emulation.ListBox
		Implements ISalDragDrop
		Implements ISalList
        Implements IMessageable

#Region "Sal Messaging"

        ''' <summary>
        ''' Every delegate here has the same signature, a single WindowsMsgEventArgs, so any handler
        ''' with that shape can be bound to any of these message kinds.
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
        Public Delegate Sub DragCanAutoStartEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub DragDroppedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub DragEndEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub DragEnterEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub DragExitEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub DragMoveEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub DragNotifyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub DragStartEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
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
        Public Delegate Sub RowSetContextEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub RowValidateEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub ScrollBarEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub SetFocusEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub SqlErrorEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub TimerEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub UserEventEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub ValidateEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub WMCharEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub WMKeyDownEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub WMKeyUpEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub WMLButtonDownEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub WMMouseMoveEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub WMRButtonDownEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Delegate Sub WMRButtonUpEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

#End Region

#Region " Private Data "

        ''' <summary>
        ''' These hold the last value assigned through VerticalScroll and HorizontalScroll, and the
        ''' getters return them rather than reading the base scrollbar flags.
        ''' </summary>
        Private m_VerticalScroll As Boolean
        Private m_HorizontalScroll As Boolean
#End Region


#Region " Public Methods "

		''' <summary>
		''' Returns 1 when the record at nIdx is replaced by one with the same text and newValue,
		''' and -1 for a bad index or any exception; with three items, nIdx 3 or -1 gives -1 and
		''' nothing changes.
		''' </summary>
		Public Function VisListSetValue(ByVal nIdx As Long, ByVal newValue As Long) As Long Implements ISalList.VisListSetValue
			Dim returnValue As Long

			If (nIdx >= 0 AndAlso nIdx < Me.Items.Count) Then
				Try
                    ' The cast requires the item to be a VisRecord; any other item type throws
                    ' here and is reported through the catch as -1.
                    Dim sTextLine = CType(Me.Items(nIdx), VisRecord).Text

                    ' Removing and reinserting at the same index keeps the item's position; if the
                    ' insert throws, the item stays removed and -1 is returned.
                    Me.Items.RemoveAt(nIdx)
                    ' The new record takes the base control's current UseTabStops setting, not the
                    ' setting of the record it replaces.
                    Me.Items.Insert(nIdx, New VisRecord(Me, sTextLine, newValue, MyBase.UseTabStops))

                    returnValue = 1
				Catch ex As Exception
					SalTrace.WriteLine("SalListBox", "VisListSetValue", "Exception occured: " & ex.Message, TraceLevel.Error)
					returnValue = -1
				End Try
			Else		' Index out of range.
				returnValue = -1
			End If

			Return returnValue
		End Function

        ''' <summary>
        ''' Always reports False, so callers querying drop-down state on this list box never see it
        ''' as open.
        ''' </summary>
        Public Function VisListGetDropDownState() As Boolean Implements ISalList.VisListGetDropDownState
            Return False
        End Function


#End Region

#Region " Public Properties "

        ''' <summary>
        ''' Read-only, so callers can change the tab-stop values inside the array but cannot swap in
        ''' a different array.
        ''' </summary>
        Public ReadOnly Property TabStops As SalNumericArray(Of SalDecimal)
            Get
                Return m_TabsNumArray
            End Get
        End Property

        ''' <summary>
        ''' Visible tells the designer to write this property's value into serialized form code.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
        Public Property StatusText As String
			Get
				Return m_strStatusText
			End Get
			Set(value As String)
				m_strStatusText = value
			End Set
        End Property

        ''' <summary>
        ''' The setter keeps the stored flag and the base VerticalScrollbar in step.
        ''' </summary>
        Public Property VerticalScroll As Boolean
            Get
                Return m_VerticalScroll
            End Get
            Set(value As Boolean)
                m_VerticalScroll = value
                Me.VerticalScrollbar = value
            End Set
        End Property

        ''' <summary>
        ''' Same pattern as VerticalScroll, applied to the base HorizontalScrollbar.
        ''' </summary>
        Public Property HorizontalScroll As Boolean
            Get
                Return m_HorizontalScroll
            End Get
            Set(value As Boolean)
                m_HorizontalScroll = value
                Me.HorizontalScrollbar = value
            End Set
        End Property

        ''' <summary>
        ''' Content makes the designer serialize the collection's items instead of the reference,
        ''' which fits a read-only property whose contents are edited in place.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public ReadOnly Property SalProperties As SalPropertyCollection
			Get
				Return m_SalProperties
			End Get
		End Property

		''' <summary>
		''' Assigning also sets the base Sorted flag, so the stored flag and the control's sorting
		''' agree.
		''' </summary>
		Public Property SalSorted As Boolean
			Get
				Return m_bSorted
			End Get
			Set
				m_bSorted = Value
				MyBase.Sorted = Value
			End Set
		End Property

		''' <summary>
		''' True maps to WPF SelectionMode.Multiple and False to Single; this setter never chooses
		''' Extended.
		''' </summary>
		Public Property MultipleSelection As Boolean
			Get
				Return m_bMultipleSelection
			End Get
			Set
				m_bMultipleSelection = Value
				If m_bMultipleSelection Then
					MyBase.SelectionMode = Global.System.Windows.Controls.SelectionMode.Multiple
				Else
					MyBase.SelectionMode = Global.System.Windows.Controls.SelectionMode.Single
				End If
			End Set
		End Property

		''' <summary>
		''' Browsable(False) hides the label reference from the designer's property grid.
		''' </summary>
		<Browsable(False)>
		Public Property Label As Wpf.Emulation.Label
			Get
				Return m_lblMyLabel
			End Get
			Set
				m_lblMyLabel = Value
			End Set
		End Property

		Public Property LabelName As String
			Get
				Return m_labelName
			End Get
			Set
				m_labelName = Value
			End Set
		End Property

#End Region

#Region " Public Functions "

		''' <summary>
		''' True when Text equals the empty string; VB string comparison treats Nothing as empty, so
		''' a null Text also gives True.
		''' </summary>
		Public Function IsNull() As Boolean
			Try
				If Me.Text = String.Empty Then
					Return True
				Else
					Return False
				End If
			Catch ex As Exception
				' After an exception is traced, the function ends without a Return and yields the
				' default, False.
				SalTrace.WriteLine("SalComboBox", "IsNull", "Exception occured: " & ex.Message, TraceLevel.Error)
			End Try

		End Function

#End Region

#Region " Protected Methods "
		''' <summary>
		''' Wrapping here with value 0 and tab stops off makes items added through the base path
		''' VisRecords, which VisListSetValue and GetSelectedFont cast to.
		''' </summary>
		Protected Overrides Sub AddItem(val As Object)
			MyBase.AddItem(New VisRecord(Me, val, 0, False))
		End Sub

#End Region
	End Class


	''' <summary>
	''' List box whose items are the names of the installed font families known to System.Drawing.
	''' </summary>
	Public Class SalFontNameListBox
		Inherits SalListBox

		Public Sub New()
			MyBase.New()
		End Sub

		''' <summary>
		''' Runs on every Loaded event, so each load clears the list and refills it with flags 0.
		''' </summary>
		Private Sub OnLoaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
			Me.Populate(0)
		End Sub

		Public Function Populate(flags As Long) As Long
			Dim rc As Long

			' Clearing first keeps repeated loads from duplicating the font names.
			Me.Items.Clear()

			' With no families, cnt is 0, the array gets length 0, and the loop and the adds do
			' nothing.
			Dim cnt = Drawing.FontFamily.Families.Count()
			Dim arr = New String(cnt - 1) {}

			For idx = 0 To cnt - 1
				arr(idx) = Drawing.FontFamily.Families(idx).Name
			Next
			' Array.Sort on strings uses the current culture's comparer, so the order is
			' alphabetical under culture rules, whatever order Families returns.
			System.Array.Sort(arr)

			For Each sFont In arr
				' Each font name becomes a record with value 0 and tab stops off, the same shape
				' AddItem produces.
				Dim newValue = New VisRecord(Me, sFont, 0, False)
				Me.Items.Add(newValue)
			Next

			Return rc
		End Function

		''' <summary>
		''' When an item is selected, fills fontName from that record's text, sets fontType to 4 and
		''' returns True; with no selection (index -1) it returns False and leaves both ByRef
		''' arguments unchanged.
		''' </summary>
		Public Function GetSelectedFont(ByRef fontName As String, ByRef fontType As Long) As Boolean
			Dim index = Me.SelectedIndex
			If index >= 0 Then
                Dim tRec As VisRecord = CType(Me.Items(index), VisRecord)

                fontName = tRec.Text

				' A useful default.
				fontType = 4
				Return True
			End If

			Return False
		End Function

    End Class

End Namespace
