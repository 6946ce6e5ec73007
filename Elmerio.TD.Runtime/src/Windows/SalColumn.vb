' SalColumn presents one column of a grid as a window-like object, so runtime code can read and
' set the column's text, flags, font, width and visibility the way it would for any other control.
' The indexed constructor binds to the grid column at the given position, or appends a new text
' column when the grid has too few. It then ties the column to the DataTable column at the same
' index and subscribes to the column's change and drop-down notifications. Cell changes go through
' HandleCellChanged, which marks row and column edit flags on the grid and sends SAM_AnyEdit to
' both the column and the grid. The Text setter raises the grid's SetValueByCode flag around its
' writes and restores the caller's value afterwards.
Imports Elmerio.TD.Common
Imports Elmerio.TD.Wpf.Common
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports System.Windows.Media
Imports System.Windows

Namespace Windows
    Partial Public Class SalColumn
        Implements ISalField, IMessageable, ISalList, ISalCheckable, IVarLookupColumn
#Region "Base Classes Data"
        ''' <summary>
        ''' When SetAltRoot has assigned this, WindowClassName reports this object's type name
        ''' instead of the column's own type name.
        ''' </summary>
        Private m_AltRoot As ISalWindow
        ''' <summary>
        ''' The wrapped grid column. FlowDirection and Enabled check it for Nothing; most other
        ''' members read it directly and expect the indexed constructor to have set it.
        ''' </summary>
        Protected Friend m_MySalColumn As IDataGridColumn
        ''' <summary>
        ''' The owning grid, taken from ISalGrid.GetGrid. It supplies the DataTable, the current row
        ''' and cell, the edit flags and the window that drop-down messages are sent to.
        ''' </summary>
        Protected Friend m_MySalGrid As SalChildGrid
        ''' <summary>
        ''' One index serves both the grid's Columns collection and its DataTable.Columns, so the
        ''' two collections must line up position for position.
        ''' </summary>
        Protected m_intColumnIndex As Integer
        Private m_lblMyLabel As Wpf.Emulation.Label
        Private m_maxDataLength As Long = -1
        Protected m_intFormat As SalFormat.Format
        Protected Friend m_strExistingText As String
        Protected m_bChangingText As Boolean
        Protected m_strPicture As String = String.Empty
        Protected Friend m_strMask As String = String.Empty
        Protected m_FieldKeepMask As Boolean
        Protected m_Country As SalFormat.Country
        Protected m_bEdited As Boolean
        Protected m_JustifyFlag As Justification
        Public m_bUserEditing As Boolean
        Private mSort As Boolean
        Private m_CellType As Elmerio.TD.Common.CellType
        Private m_FooterCaption As String = ""
        ''' <summary>
        ''' The identifier shared with the wrapped column's ColumnId. It is either copied from that
        ''' column or freshly generated by the constructor.
        ''' </summary>
        Private mColumnId As String
        Private mInvalidatedAggregate As Long
        ''' <summary>
        ''' This and the five flags below are set one at a time by VisWinSetFlags and combined by
        ''' VisWinGetFlags. Only the display-only flag also changes the column itself.
        ''' </summary>
        Friend m_Required As Boolean
        Private m_NoClear As Boolean
        Private m_NoClearEditFlag As Boolean
        Private m_EnableWhenNotNull As Boolean
        Private m_FitPath As Boolean
        Private m_DisplayOnly As Boolean
#End Region

#Region "Blocking variables"
        Private m_strPreviousValue As String
        Private m_bCanUndo As Boolean
        Protected m_TranslateNulls As Boolean
#End Region
#Region "Visual Properties"
        Private m_labelName As String
        Private m_CheckedValue As String = ""
        Private m_UnCheckedValue As String = ""
        Private m_blnIsRunTimeColumn As Boolean
        Private m_IgnoreCase As Boolean
        Private m_CellColorStyle As Array
        ''' <summary>
        ''' WindowGetProperty reads named properties from this collection through
        ''' SalWindows.GetSalProperty.
        ''' </summary>
        Private m_SalProperties As New SalPropertyCollection
        Private m_ContextMenu As SalContextMenu
        Private mAutoDropDown As Boolean
        Private mAllowTextEditing As Boolean
#End Region

#Region "Events"
        Public Event AnyEdit As AnyEditEventHandler
        Public Event CaptionDoubleClick As CaptionDoubleClickEventHandler
        Public Event CornerClick As CornerClickEventHandler
        Public Event Clicked As ClickedEventHandler
        Public Event ColumnSelectClick As ColumnSelectClickEventHandler
        Public Event Create As CreateEventHandler
        Public Event CreateComplete As CreateCompleteEventHandler
        Public Event Destroy As DestroyEventHandler
        Public Event DoubleClicked As DoubleClickedEventHandler
        Public Event DroppingDown As DroppingDownEventHandler
        Public Event DropFiles As DropFilesEventHandler
        Public Event FieldEdit As FieldEditEventHandler
        Public Event KillFocus As KillFocusEventHandler
        Public Event SetFocus As SetFocusEventHandler
        Public Event UserEvent As UserEventEventHandler
        Public Event Validate As ValidateEventHandler
        Public Event ContextMenuClick As ContextMenuClickEventHandler
        Public Event WMRButtonDown As WMRButtonDownEventHandler
        Public Event WMRButtonUp As WMRButtonUpEventHandler
        Public Event WMKeyUp As WMKeyUpEventHandler
        Public Event WMMouseMove As WMMouseMoveEventHandler
        Public Event WMChar As WMCharEventHandler
        Public Event WMLButtonDown As WMLButtonDownEventHandler
        Public Event WMKeyDown As WMKeyDownEventHandler
        Public Event WMLButtonDblClk As WMLButtonDblClkEventHandler
        Public Event WMRButtonDblClk As WMRButtonDblClkEventHandler
        Public Event ActivateForm As ActivateFormEventHandler
        Public Event WMSize As WMSizeEventHandler
        Public Event WMLButtonUp As WMLButtonUpEventHandler
        '' The following are for grid events.
        '' ALSO LOOK IN SALGRID ADVISE AND UNADVISE EVENTS
        Public Event AppExit As AppExitEventHandler
        Public Event AppStartup As AppStartupEventHandler
        Public Event CloseForm As CloseFormEventHandler
        Public Event CornerDoubleClick As CornerDoubleClickEventHandler
        Public Event CountRows As CountRowsEventHandler
        Public Event DropDown As DropDownEventHandler
        Public Event EndCellTab As EndCellTabEventHandler
        Public Event FetchDone As FetchDoneEventHandler
        Public Event FetchRow As FetchRowEventHandler
        Public Event Help As HelpEventHandler
        Public Event Print As PrintEventHandler
        Public Event ReportFetchInit As ReportFetchInitEventHandler
        Public Event ReportFetchNext As ReportFetchNextEventHandler
        Public Event ReportFinish As ReportFinishEventHandler
        Public Event ReportNotify As ReportNotifyEventHandler
        Public Event ReportStart As ReportStartEventHandler
        Public Event RowHeaderClick As RowHeaderClickEventHandler
        Public Event RowHeaderDoubleClick As RowHeaderDoubleClickEventHandler
        Public Event RowValidate As RowValidateEventHandler
        Public Event ScrollBar As ScrollBarEventHandler
        Public Event SqlError As SqlErrorEventHandler
        Public Event Timer As TimerEventHandler
        Public Event DragDropped As DragDroppedEventHandler
        Public Event DragCanAutoStart As DragCanAutoStartEventHandler
        Public Event DragStart As DragStartEventHandler
        Public Event DragEnd As DragEndEventHandler
        Public Event DragNotify As DragNotifyEventHandler
        Public Event DragExit As DragExitEventHandler
        Public Event DragMove As DragMoveEventHandler
        Public Event DragEnter As DragEnterEventHandler

#End Region

        Public Property CellType() As Elmerio.TD.Common.CellType
            Get
                Return m_CellType
            End Get
            Set(ByVal value As Elmerio.TD.Common.CellType)
                m_CellType = value
            End Set
        End Property

        ''' <summary>
        ''' Only text columns carry word wrap. Any other column kind reads as False and silently
        ''' ignores writes.
        ''' </summary>
        Public Property WordWrap() As Boolean
            Get
                If TypeOf m_MySalColumn Is IDataGridTextColumn Then
                    Return DirectCast(m_MySalColumn, IDataGridTextColumn).WordWrap
                Else
                    Return False
                End If
            End Get
            Set(ByVal value As Boolean)
                If TypeOf m_MySalColumn Is IDataGridTextColumn Then
                    DirectCast(m_MySalColumn, IDataGridTextColumn).WordWrap = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' With no wrapped column, this reads as LeftToRight and ignores writes, so it is safe to
        ''' call before the column is bound.
        ''' </summary>
        Public Property FlowDirection() As System.Windows.FlowDirection
            Get
                If Not (m_MySalColumn Is Nothing) Then
                    Return m_MySalColumn.FlowDirection
                Else
                    Return System.Windows.FlowDirection.LeftToRight
                End If
            End Get
            Set(ByVal value As System.Windows.FlowDirection)
                If Not (m_MySalColumn Is Nothing) Then
                    m_MySalColumn.FlowDirection = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' This is an alias of Enabled. For button columns it switches IsEnabled; for every other
        ''' column kind it inverts IsReadOnly.
        ''' </summary>
        Public Property Editable() As Boolean
            Get
                Return Enabled
            End Get
            Set(ByVal value As Boolean)
                Enabled = value
            End Set
        End Property

        ''' <summary>
        ''' Reads through QueryColumnWidth, and CInt rounds the SalDecimal to the nearest integer,
        ''' with ties going to the even number. For example, 120.6 reads as 121 and 120.5 reads as
        ''' 120. Writes go through SetColumnWidth.
        ''' </summary>
        Public Property ColumnWidth() As Integer
            Get
                Dim width As SalDecimal
                QueryColumnWidth(width)
                Return CInt(width.Value)
            End Get
            Set(ByVal value As Integer)
                SetColumnWidth(value)
            End Set
        End Property

        Friend ReadOnly Property ColumnId() As String
            Get
                Return mColumnId
            End Get
        End Property

        ''' <summary>
        ''' Lets code that builds on this column make WindowClassName report another object's class
        ''' name.
        ''' </summary>
        Protected Sub SetAltRoot(ByVal newRoot As ISalWindow)
            m_AltRoot = newRoot
        End Sub

        ''' <summary>
        ''' Leaves both the grid and the column unset. In that state only members that test for
        ''' Nothing, such as FlowDirection and Enabled, behave predictably.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Binds this wrapper to the column at intColumnIndex of the grid behind Grid. It fills in
        ''' the header, binding path and identifier, and hooks the change and drop-down handlers.
        ''' </summary>
        Public Sub New(ByVal Grid As ISalGrid, ByVal intColumnIndex As Integer)
            m_MySalGrid = Grid.GetGrid
            'Assume that the column is defined on the grid
            If m_MySalGrid.Columns.Count > intColumnIndex Then
                ' The existing column is reused only if it implements IDataGridColumn; DirectCast
                ' throws otherwise. When the index is past the end, a new text column is appended
                ' instead. For example, a grid with 3 columns and index 3 gains a fourth column at
                ' position 3, so the index still matches.
                m_MySalColumn = DirectCast(m_MySalGrid.Columns(intColumnIndex), IDataGridColumn)
            Else
                m_MySalColumn = New DataGrid.TextColumn
                m_MySalGrid.Columns.Add(DirectCast(m_MySalColumn, DataGrid.TextColumn))
            End If
            ' An existing id is kept, so wrapping the same column twice yields the same ColumnId.
            ' Only a blank id gets a new GUID, and that GUID is written back onto the column.
            If String.IsNullOrEmpty(m_MySalColumn.ColumnId) Then
                Me.mColumnId = Guid.NewGuid.ToString()
                m_MySalColumn.ColumnId = Me.ColumnId
            Else
                Me.mColumnId = m_MySalColumn.ColumnId
            End If
            ' The DataTable must have a column at this index; the header caption and the binding
            ' path both come from it.
            Dim column As System.Data.DataColumn = m_MySalGrid.DataTable.Columns(intColumnIndex)

            ' A header set at design time wins; the DataTable caption fills in only an empty
            ' header.
            If String.IsNullOrEmpty(m_MySalColumn.HeaderText) Then
                m_MySalColumn.HeaderText = column.Caption
            End If
            ' The binding path is always replaced with the DataTable column name, so cells show
            ' that field whatever path the column had before.
            m_MySalColumn.BindingPath = column.ColumnName

            If TypeOf m_MySalColumn Is DataGrid.DropDownColumn Then
                Dim drpColumn As DataGrid.DropDownColumn
                drpColumn = DirectCast(m_MySalColumn, DataGrid.DropDownColumn)
                ' Drop-down columns forward their drop-down notification to HandleDropDown, which
                ' turns it into a SAM_DropDown message.
                AddHandler drpColumn.OnDropDown, AddressOf HandleDropDown
            End If
            ' Every column kind routes its value changes to HandleCellChanged.
            AddHandler m_MySalColumn.OnChange, AddressOf HandleCellChanged

            m_intColumnIndex = intColumnIndex
            ' The formatting country comes from the current culture's name, such as "en-US", when
            ' the column is created.
            m_Country = SalFormat.GetCountryFromCultureCode(System.Globalization.CultureInfo.CurrentCulture.Name)
            ' This runs after m_intColumnIndex is assigned because InitializeDropDownColumn reads
            ' that index to find the DataTable column.
            If TypeOf m_MySalColumn Is DataGrid.DropDownColumn Then
                InitializeDropDownColumn()
            End If
        End Sub

        Private Sub InitializeDropDownColumn()
            Dim dataType As Type = m_MySalGrid.DataTable.Columns(m_intColumnIndex).DataType
            ' Passes the bound DataTable column's data type to the drop-down column so that its
            ' items are formatted for that type.
            DirectCast(m_MySalColumn, DataGrid.DropDownColumn).FormatItems(dataType)
        End Sub

        ''' <summary>
        ''' Turns the column's drop-down notification into a SAM_DropDown message with zero
        ''' parameters, sent to the window the grid returns for this column index.
        ''' </summary>
        Private Sub HandleDropDown(ByVal sender As Object, ByVal e As System.EventArgs)
            'Needto pass 8217 the column number.
            SalWindows.SendMsg(m_MySalGrid.GetColumnWindow(m_intColumnIndex, 1), SalWindows.SAM_DropDown, 0, Elmerio.TD.Runtime.SalSystem.SalMsgParam.Zero)
        End Sub

        ''' <summary>
        ''' Runs on every cell change of the wrapped column. It records the edit on the grid and
        ''' notifies both the column and the grid.
        ''' </summary>
        Friend Sub HandleCellChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                ' Changes made while SetValueByCode is set are ignored, so no edit flags are added
                ' and no SAM_AnyEdit is sent for them.
                If SetValueByCode = True Then
                    Return
                End If

                ' TextChange runs before any flags are set or messages are sent.
                TextChange()

                '' SalColumnDate m_bchanging text may have analagous code
                If TypeOf m_MySalColumn Is DataGrid.TextColumn Then
                    '' If we are in edit mode flag both row and column.
                    '' If we are not in edit mode flag the row and the send to update the entire 
                    '' row in the underlying table.  This may cause problems with random generation
                    '' unless we do this from SalGrid.UpdateTable.
                    If m_MySalGrid.IsInEditMode Then
                        ' In edit mode, only the current row's column edit flag is added before
                        ' SAM_AnyEdit goes to the column and then to the grid. Outside edit mode,
                        ' the row gets flag value 4 and no message is sent.
                        m_MySalGrid.AddColumnEditFlag(m_MySalGrid.CurrentRowNum, Me.ColumnIndex)
                        SalWindows.SendMsg(Me, SalWindows.SAM_AnyEdit, 0, Nothing)
                        SalWindows.SendMsg(m_MySalGrid, SalWindows.SAM_AnyEdit, 0, Nothing)
                    Else
                        'This can cause a performance hit because all grid fields are evaluated;
                        'However it is needed when if not in edit mode, flag the row as changed.
                        'Throws the grid to UpdateTable and allows one way code to function.
                        m_MySalGrid.AddRowFlags(m_MySalGrid.CurrentRowNum, 4)
                    End If
                Else 'Checkbox, dropdown
                    ' Every column kind other than text, such as check box or drop-down, gets both
                    ' the row flag 4 and the column edit flag, plus SAM_AnyEdit to the column and
                    ' the grid, whether or not the grid is in edit mode.
                    m_MySalGrid.AddRowFlags(m_MySalGrid.CurrentRowNum, 4)
                    m_MySalGrid.AddColumnEditFlag(m_MySalGrid.CurrentRowNum, Me.ColumnIndex)
                    SalWindows.SendMsg(Me, SalWindows.SAM_AnyEdit, 0, Nothing)
                    SalWindows.SendMsg(m_MySalGrid, SalWindows.SAM_AnyEdit, 0, Nothing)
                End If
            Catch ex As Exception
                ' Exceptions are traced at error level and swallowed, so a failure here never
                ' propagates back into the grid's change notification.
                SalTrace.WriteLine("SalColumn", "HandleCellChanged", "Exception occured: " & ex.Message, TraceLevel.Error)
            End Try
        End Sub

        '
        ' ==========================================================================
        ' Window Class Methods
        ' ==========================================================================
        '
        Public Function WindowClassName() As String Implements ISalWindow.WindowClassName
            ' Without an alternate root, the name is this object's own runtime type name. For
            ' example, a SalColumnDecimal reports "SalColumnDecimal".
            If m_AltRoot Is Nothing Then
                Return Me.GetType().Name
            End If
            Return DirectCast(m_AltRoot, Object).GetType().Name
        End Function

        ''' <summary>
        ''' A column cannot be raised above other windows, so this reports False without acting.
        ''' </summary>
        Public Function BringWindowToTop() As Boolean Implements ISalWindow.BringWindowToTop
            Return False
        End Function

        ''' <summary>
        ''' Reports success without moving anything.
        ''' </summary>
        Public Function Center() As Boolean Implements ISalWindow.Center
            Return True
        End Function

        Public ReadOnly Property ControlType() As Long Implements ISalWindow.ControlType
            Get
                ' Callers such as GetNextChild compare this value against type masks.
                Return SalConstants.ControlType.COLUMN
            End Get
        End Property

        ''' <summary>
        ''' A button column maps to IsEnabled; every other column kind maps to not IsReadOnly. With
        ''' no wrapped column, the getter returns False and the setter does nothing.
        ''' </summary>
        Public Property Enabled() As Boolean Implements ISalWindow.Enabled
            Get
                Dim bRet As Boolean
                If Not (m_MySalColumn Is Nothing) Then
                    If TypeOf m_MySalColumn Is DataGrid.ButtonColumn Then
                        bRet = DirectCast(m_MySalColumn, DataGrid.ButtonColumn).IsEnabled
                    Else
                        bRet = Not (m_MySalColumn.IsReadOnly)
                    End If
                End If

                Return bRet
            End Get
            Set(ByVal Value As Boolean)
                ' Grid does not open.  
                If Not (m_MySalColumn Is Nothing) Then
                    If TypeOf m_MySalColumn Is DataGrid.ButtonColumn Then
                        DirectCast(m_MySalColumn, DataGrid.ButtonColumn).IsEnabled = Value
                    Else
                        ' Setting display-only through VisWinSetFlags writes the same IsReadOnly
                        ' value, so it also changes what Enabled reads.
                        m_MySalColumn.IsReadOnly = Not (Value)
                    End If
                End If
            End Set
        End Property


        ''' <summary>
        ''' Reads the wrapped column's font. The size is converted to Long by rounding to the
        ''' nearest whole number, so 9.75 becomes 10. The four style booleans are packed into one
        ''' flags value by SalWindows.FontGet.
        ''' </summary>
        Public Function FontGet(ByRef FontName As String, ByRef Size As SalLong, ByRef EnhancementFlags As SalLong) As Boolean Implements ISalWindow.FontGet
            FontName = m_MySalColumn.Font.Name
            Size.Value = CType(m_MySalColumn.Font.Size, Long)
            EnhancementFlags.Value = SalWindows.FontGet(m_MySalColumn.Font.Bold, m_MySalColumn.Font.Italic, m_MySalColumn.Font.Strikeout, m_MySalColumn.Font.Underline)
            Return True
        End Function
        ''' <summary>
        ''' The SalDecimal overloads convert their decimal arguments to SalLong and call the
        ''' all-SalLong version. They then convert the results back, so all four overloads return
        ''' the same data.
        ''' </summary>
        Public Function FontGet(ByRef FontName As String, ByRef Size As SalLong, ByRef EnhancementFlags As SalDecimal) As Boolean Implements ISalWindow.FontGet
            Dim ret As Boolean
            Dim flags As SalLong = EnhancementFlags.ToSalLong
            ret = FontGet(FontName, Size, flags)
            EnhancementFlags = flags.ToSalDecimal
            Return ret
        End Function
        Public Function FontGet(ByRef FontName As String, ByRef Size As SalDecimal, ByRef EnhancementFlags As SalLong) As Boolean Implements ISalWindow.FontGet
            Dim ret As Boolean
            Dim lngSize As SalLong = Size.ToSalLong
            ret = FontGet(FontName, lngSize, EnhancementFlags)
            Size = lngSize.ToSalDecimal
            Return ret
        End Function
        Public Function FontGet(ByRef FontName As String, ByRef Size As SalDecimal, ByRef EnhancementFlags As SalDecimal) As Boolean Implements ISalWindow.FontGet
            Dim ret As Boolean
            Dim flags As SalLong
            Dim lngSize As SalLong = Size.ToSalLong
            flags = EnhancementFlags.ToSalLong
            ret = FontGet(FontName, lngSize, flags)
            Size = lngSize.ToSalDecimal
            EnhancementFlags = flags.ToSalDecimal
            Return ret
        End Function
        ''' <summary>
        ''' SalWindows.FontSet builds the font from the name, size and flags. The result is True
        ''' exactly when it produced a font.
        ''' </summary>
        Public Function FontSet(ByVal FontName As String, ByVal Size As Long, ByVal EnhancementFlags As Long) As Boolean Implements ISalWindow.FontSet
            m_MySalColumn.Font = SalWindows.FontSet(FontName, Size, EnhancementFlags)
            Return Not (m_MySalColumn.Font Is Nothing)
        End Function

        ''' <summary>
        ''' Unit conversion is not available per column, so this returns 0; SetSize converts through
        ''' SalWindows using the grid's form instead.
        ''' </summary>
        Public Function FormUnitsToPixels(ByVal FormUnits As Decimal, ByVal bVertical As Boolean) As Long Implements ISalWindow.FormUnitsToPixels
            Return 0
        End Function

        ''' <summary>
        ''' Columns have no location of their own, so this reports False and leaves X and Y
        ''' unchanged.
        ''' </summary>
        Public Function GetLocation(ByRef X As SalDecimal, ByRef Y As SalDecimal) As Boolean Implements ISalWindow.GetLocation
            Return False
        End Function

        ''' <summary>
        ''' Only a mask that includes the COLUMN bit yields a result: the grid's handler for the
        ''' next column index. For example, column 2 returns the handler for column 3. Any other
        ''' mask returns Nothing.
        ''' </summary>
        Public Function GetNextChild(ByVal lngTypeMask As Long) As ISalWindow Implements ISalWindow.GetNextChild
            If (lngTypeMask And SalConstants.ControlType.COLUMN) = SalConstants.ControlType.COLUMN Then
                'Return Me.Next Column or nothing
                Dim indx As Integer = Me.ColumnIndex + 1
                Return Me.m_MySalGrid.ColumnHandler(indx)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Reports success without writing Width or Height.
        ''' </summary>
        Public Function GetSize(ByRef Width As SalDecimal, ByRef Height As SalDecimal) As Boolean Implements ISalWindow.GetSize
            Return True
        End Function

        ''' <summary>
        ''' Returns 5 when the column is visible and 2 when it is hidden.
        ''' </summary>
        Public Function GetState() As Long Implements ISalWindow.GetState
            If m_MySalColumn.IsVisible Then
                Return 5
            End If
            Return 2
        End Function

        ''' <summary>
        ''' The text is formatted with m_intFormat and cut to Length characters. The return value is
        ''' the length after cutting: "12345.67" with Length 5 gives "12345" and returns 5. A Length
        ''' of -1 keeps the whole text; any other negative Length makes Substring throw.
        ''' </summary>
        Public Function GetText(ByRef sText As String, ByVal Length As Long) As Long Implements ISalWindow.GetText
            sText = GetFormattedText(CurrentCellValue, Me.m_intFormat)
            If Length <> -1 AndAlso sText.Length > Length Then
                sText = sText.Substring(0, CInt(Length))
            End If
            Return sText.Length
        End Function

        Public Function Invalidate() As Boolean Implements ISalWindow.Invalidate
            'Not planning to implement this function
            Return True
        End Function

        Public Function MoveObject(ByVal X As Decimal, ByVal Y As Decimal) As Boolean Implements ISalWindow.MoveObject
            Return False
        End Function

        ''' <summary>
        ''' When a SalTimer fires, its TimerID goes out as the first parameter of SAM_Timer; a tick
        ''' from any other sender sends zero in both parameters.
        ''' </summary>
        Friend Sub OnTick(ByVal sender As Object, ByVal e As System.EventArgs) Implements ISalWindow.OnTick
            If TypeOf sender Is SalTimer Then
                SalWindows.SendMsg(Me, SalWindows.SAM_Timer, DirectCast(sender, SalTimer).TimerID, Elmerio.TD.Runtime.SalSystem.SalMsgParam.Zero)
            Else
                SalWindows.SendMsg(Me, SalWindows.SAM_Timer, Elmerio.TD.Runtime.SalSystem.SalMsgParam.Zero, Elmerio.TD.Runtime.SalSystem.SalMsgParam.Zero)
            End If
        End Sub

        ''' <summary>
        ''' A column in a table window reports the grid's parent form. Otherwise the grid itself is
        ''' returned as the parent window, which requires the grid to implement ISalParentWindow.
        ''' </summary>
        Public ReadOnly Property ParentForm() As ISalParentWindow Implements ISalWindow.ParentForm
            Get
                If Me.m_MySalGrid.IsTableWindow() Then
                    Return Me.m_MySalGrid.ParentForm
                Else
                    Return CType(Me.m_MySalGrid, ISalParentWindow)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Always returns 0, matching FormUnitsToPixels.
        ''' </summary>
        Public Function PixelsToFormUnits(ByVal NumPixels As Long, ByVal bVertical As Boolean) As Decimal Implements ISalWindow.PixelsToFormUnits
            Return 0
        End Function

        Public Function PutFocus() As Boolean Implements ISalWindow.PutFocus
            Return True
        End Function

        ''' <summary>
        ''' Columns cannot be placed, so this reports False.
        ''' </summary>
        Public Function SetLocation(ByVal X As Decimal, ByVal Y As Decimal) As Boolean Implements ISalWindow.SetLocation
            Return False
        End Function

        Public Function SetSize(ByVal Width As Decimal, ByVal Height As Decimal) As Boolean Implements ISalWindow.SetSize
            ' Only Width is used. It is converted from form units to pixels using the grid's form;
            ' Height is ignored.
            m_MySalColumn.ColumnWidth = CInt(SalWindows.FormUnitsToPixels(Width, False, m_MySalGrid.FindForm))
            Return True
        End Function

        Public Property Title() As String
            Get
                Return m_MySalColumn.HeaderText
            End Get
            Set(ByVal value As String)
                m_MySalColumn.HeaderText = value
            End Set
        End Property

        ''' <summary>
        ''' Unlike SetSize, the value is written directly as the pixel width, with no form-unit
        ''' conversion.
        ''' </summary>
        Public Sub SetWidth(ByVal newWidth As Long)
            m_MySalColumn.ColumnWidth = newWidth
        End Sub

        ''' <summary>
        ''' Returns the current cell's value as text. For check box and radio columns it returns the
        ''' configured checked or unchecked text instead.
        ''' </summary>
        Public Property Text() As String Implements ISalWindow.Text
            Get
                Dim ret As String = String.Empty
                Dim obj As Object = CurrentCellValue
                ' A Nothing cell value reads as an empty string rather than raising an error.
                If obj Is Nothing Then
                    ret = String.Empty
                Else
                    ret = obj.ToString()
                End If

                If TypeOf m_MySalColumn Is DataGrid.CheckBoxColumn OrElse TypeOf m_MySalColumn Is DataGrid.RadioButtonColumn Then
                    ' Only the exact string "True" counts as checked. For example, a Boolean True
                    ' cell gives "True" and maps to CheckBoxValue, while an empty or null cell
                    ' maps to UnCheckBoxValue.
                    If ret = "True" Then
                        ret = CheckBoxValue
                    Else
                        ret = UnCheckBoxValue
                    End If
                End If

                Return ret
            End Get
            Set(ByVal value As String)
                ' The caller's skip-event flag is saved here and put back on every text, typed and
                ' check box path, so a nested call leaves the outer setting as it found it.
                Dim origSkipEventFlag As Boolean = m_MySalGrid.SetValueByCode
                ''set skip event flag
                m_MySalGrid.SetValueByCode = True
                If TypeOf m_MySalColumn Is DataGrid.CheckBoxColumn OrElse TypeOf m_MySalColumn Is DataGrid.RadioButtonColumn Then
                    ' The match is exact unless IgnoreCase is set. For example, with CheckBoxValue
                    ' "Y" and IgnoreCase on, "y" stores "true". Any text that does not match,
                    ' including empty, stores "false".
                    If value = Me.CheckBoxValue OrElse (Me.IgnoreCase AndAlso value.ToLower = Me.CheckBoxValue.ToLower) Then
                        Me.CurrentCellValue = "true"
                    Else
                        Me.CurrentCellValue = "false"
                    End If
                    ''reset skip event flag
                    m_MySalGrid.SetValueByCode = origSkipEventFlag
                Else
                    ''reset skip event flag
                    m_MySalGrid.SetValueByCode = origSkipEventFlag
                    ' Typed columns are written through NullableValue after the flag has been
                    ' restored, so these writes run with the caller's SetValueByCode setting.
                    If TypeOf Me Is SalColumnDecimal Then
                        Dim decVal As SalDecimal
                        ' An empty string becomes a null SalDecimal. Any other text goes through
                        ' CDec, which throws on non-numeric text such as "abc".
                        If value = "" Then
                            decVal = New SalDecimal
                            decVal.SetNull()
                        Else
                            decVal = New SalDecimal(CDec(value))
                        End If
                        DirectCast(Me, SalColumnDecimal).NullableValue = decVal
                    ElseIf TypeOf Me Is SalColumnLong Then
                        Dim longVal As SalLong
                        If value = "" Then
                            longVal = New SalLong
                            longVal.SetNull()
                        Else
                            ' CLng rounds to the nearest integer with ties going to even, so
                            ' "12.5" stores 12 and "13.5" stores 14.
                            longVal = New SalLong(CLng(value))
                        End If
                        DirectCast(Me, SalColumnLong).NullableValue = longVal
                    ElseIf TypeOf Me Is SalColumnDate Then
                        Dim dateVal As SalDate
                        If value = "" Then
                            dateVal = New SalDate
                            dateVal.SetNull()
                        Else
                            ' Non-empty text is handed to the SalDate string constructor for
                            ' parsing; empty text gives a null date.
                            dateVal = New SalDate(value)
                        End If
                        DirectCast(Me, SalColumnDate).NullableValue = dateVal
                    Else
                        ''set skip event flag
                        m_MySalGrid.SetValueByCode = True
                        ' Plain columns raise the flag again around the direct cell write, so
                        ' HandleCellChanged sees this as a change made by code.
                        Me.CurrentCellValue = value
                        ''reset skip event flag
                        m_MySalGrid.SetValueByCode = origSkipEventFlag
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' The getter always returns an empty string; the setter stores the tip on the wrapped
        ''' column.
        ''' </summary>
        Public Property ToolTip() As String
            Get
                Return String.Empty
            End Get
            Set(ByVal Value As String)
                m_MySalColumn.ToolTip = Value
            End Set
        End Property

        Public Function Update() As Boolean Implements ISalWindow.Update
            Return True
        End Function

        ''' <summary>
        ''' Hiding first clears the current-cell mark when that cell is in this column. It then
        ''' changes visibility and either rebuilds the column's place in the grid or refreshes the
        ''' context menu.
        ''' </summary>
        Public Property Visible() As Boolean Implements ISalWindow.Visible
            Get
                Return m_MySalColumn.IsVisible
            End Get
            Set(ByVal Value As Boolean)
                ' Hiding is buggy in this version of the gridview.
                ' therefore, hide and then turn edit mode off
                Dim oCurrentCell As GridViewCell

                If Value = False Then
                    oCurrentCell = m_MySalGrid.CurrentCell
                    ' The current cell is matched to this column by DisplayIndex. The DirectCast
                    ' requires the wrapped column to be a GridViewColumn.
                    If Not oCurrentCell Is Nothing _
                            AndAlso oCurrentCell.IsCurrent _
                            AndAlso Not oCurrentCell.Column Is Nothing _
                            AndAlso oCurrentCell.Column.DisplayIndex = DirectCast(m_MySalColumn, GridViewColumn).DisplayIndex Then

                        m_MySalGrid.CurrentCell.IsCurrent = False
                    End If
                End If
                ' now do the hide/show

                m_MySalColumn.IsVisible = Value
                ' this prevents exceptions getting really bad errors like stack overflow.
                If Not m_MySalGrid.IsMeasureValid Then
                    'This refreshes the UI, if it shows it is re-added.
                    Dim column As GridViewColumn
                    Dim colIndex As Integer

                    ' The column is removed and re-inserted at the same index, so the column order
                    ' is kept while the grid rebuilds its display of the column.
                    column = TryCast(m_MySalColumn, GridViewColumn)
                    colIndex = m_MySalGrid.Columns.IndexOf(column)
                    m_MySalGrid.Columns.RemoveAt(colIndex)
                    m_MySalGrid.Columns.Insert(colIndex, column)
                Else
                    ' When the grid's measure is valid, only the context menu is refreshed, so its
                    ' entries reflect the new visibility.
                    m_MySalGrid.UpdateContextMenu()
                End If
            End Set
        End Property

        Public Function VisWinGetText() As String Implements ISalWindow.VisWinGetText
            ' Returns the header text, not the cell text that GetText and Text return.
            Return m_MySalColumn.HeaderText
        End Function

        Public Function VisWinSetFlags(ByVal WinFlags As Long, ByVal bState As Boolean) As Boolean Implements ISalWindow.VisWinSetFlags
            ' WinFlags must equal exactly one of the six handled constants. A combined mask or any
            ' other value changes nothing, and the call still returns True.
            Select Case WinFlags
                Case SalWindows.WF_Required
                    If bState Then
                        Me.m_Required = True
                    Else
                        Me.m_Required = False
                    End If
                Case SalWindows.WF_NoClear
                    If bState Then
                        Me.m_NoClear = True
                    Else
                        Me.m_NoClear = False
                    End If
                Case SalWindows.WF_NoClearEditFlag
                    If bState Then
                        Me.m_NoClearEditFlag = True
                    Else
                        Me.m_NoClearEditFlag = False
                    End If
                Case SalWindows.WF_EnableWhenNotNull
                    If bState Then
                        Me.m_EnableWhenNotNull = True
                    Else
                        Me.m_EnableWhenNotNull = False
                    End If
                Case SalWindows.WF_FitPath
                    If bState Then
                        Me.m_FitPath = True
                    Else
                        Me.m_FitPath = False
                    End If
                Case SalWindows.WF_DisplayOnly
                    If bState Then
                        Me.m_DisplayOnly = True
                        ' Display-only also drives the column's read-only state, so clearing it
                        ' makes the column editable again even if it had been made read-only some
                        ' other way.
                        m_MySalColumn.IsReadOnly = True
                    Else
                        Me.m_DisplayOnly = False
                        m_MySalColumn.IsReadOnly = False
                    End If
            End Select
            Return True
        End Function

        Public Function VisWinGetFlags() As Long Implements ISalWindow.VisWinGetFlags
            ' The result starts at 0 and ORs in one constant for each set flag. For example,
            ' required plus display-only gives WF_Required Or WF_DisplayOnly, and no flags gives
            ' 0.
            Dim ret As Long
            If Me.m_Required Then
                ret = SalWindows.WF_Required
            End If
            If Me.m_NoClear Then
                ret = ret Or SalWindows.WF_NoClear
            End If
            If Me.m_NoClearEditFlag Then
                ret = ret Or SalWindows.WF_NoClearEditFlag
            End If
            If Me.m_EnableWhenNotNull Then
                ret = ret Or SalWindows.WF_EnableWhenNotNull
            End If
            If Me.m_FitPath Then
                ret = ret Or SalWindows.WF_FitPath
            End If
            If Me.m_DisplayOnly Then
                ret = ret Or SalWindows.WF_DisplayOnly
            End If

            Return ret
        End Function

        Public Function VisWinSetStyle(ByVal nStyle As Long, ByVal bState As Boolean) As Boolean Implements ISalWindow.VisWinSetStyle
            ' No style changes are supported for a column, so this reports False.
            Return False
        End Function

        Public Function WindowGetProperty(ByVal Name As String, ByRef Value As String) As Boolean Implements ISalWindow.WindowGetProperty
            ' Value receives the property stored under Name in m_SalProperties; the result comes
            ' from SalWindows.GetSalProperty.
            Return SalWindows.GetSalProperty(m_SalProperties, Name, Value)
        End Function

        Public Function CursorSet(ByVal curResource As Object, ByVal lngType As Long) As Boolean Implements ISalWindow.CursorSet
            ' This and the other cursor members below only trace a warning and report True,
            ' leaving the cursor unchanged.
            SalTrace.WriteLine("SalColumn", "CursorSet", "Function not implemented.", TraceLevel.Warning)
            Return True
        End Function

        Public Function CursorSet(ByVal curResource As System.Windows.Input.Cursor, ByVal lngType As Long) As Boolean
            SalTrace.WriteLine("SalColumn", "CursorSet", "Function not implemented.", TraceLevel.Warning)
            Return True
        End Function

        Public Function CursorClear(ByVal lngType As Long) As Boolean Implements ISalWindow.CursorClear
            SalTrace.WriteLine("SalColumn", "CursorClear", "Function not implemented.", TraceLevel.Warning)
            Return True
        End Function

        Public Function CursorSetFile(ByVal sFile As String, ByVal lngType As Long) As Boolean Implements ISalWindow.CursorSetFile
            SalTrace.WriteLine("SalColumn", "CursorSetFile", "Function not implemented.", TraceLevel.Warning)
            Return True
        End Function

        Public Function CursorSet(ByVal curResource As Byte(), ByVal lngType As Long) As Boolean
            SalTrace.WriteLine("SalColumn", "CursorSet", "Function not implemented.", TraceLevel.Warning)
            Return True
        End Function

        ''' <summary>
        ''' Columns do not accept dropped files, so this reports False.
        ''' </summary>
        Public Function DropFilesAcceptFiles(ByVal bAccept As Boolean) As Boolean Implements ISalControl.DropFilesAcceptFiles
            Return False
        End Function

        ''' <summary>
        ''' Checks the grid's parent control first, then walks up the ParentControl chain from its
        ''' parent. The first IVarLookupParent found is returned. It returns Nothing when none is
        ''' found or when an exception, which is traced, interrupts the search.
        ''' </summary>
        Public Function GetParent() As IVarLookupParent Implements IVarLookupWindow.GetParent
            Dim parentControl As IControl
            Try
                If TypeOf m_MySalGrid.ParentControl Is IVarLookupParent Then
                    Return DirectCast(m_MySalGrid.ParentControl, IVarLookupParent)
                End If
                If Not (m_MySalGrid.ParentControl Is Nothing) Then
                    parentControl = m_MySalGrid.ParentControl.ParentControl
                    Do While Not (parentControl Is Nothing)
                        If TypeOf parentControl Is IVarLookupParent Then
                            Return DirectCast(parentControl, IVarLookupParent)
                        End If
                        parentControl = parentControl.ParentControl
                    Loop
                End If
            Catch ex As Exception
                SalTrace.WriteLine("SalColumn", "GetParent", ex.Message, TraceLevel.Error)
            End Try
            Return Nothing
        End Function

    End Class

End Namespace
