Imports System.Reflection
Imports System.Resources
Imports Elmerio.TD.Common
Imports System.ComponentModel
Imports System.Data
Imports System.Threading
Imports System.Windows
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports Elmerio.TD.Runtime.Wpf.Emulation.DataGrid
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Elmerio.TD.Wpf.Common
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Database
Imports Elmerio.TD.Runtime.Automation
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.Data
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.Input


Namespace Windows
    Partial Public Class SalChildGrid
        Inherits ExtendedDataGrid

        Implements IMessageable, ISalParentWindow, ISalGrid, IVarLookupTopLevel, ISalDragDrop

#Region "Members"

        Shared nextId As Integer
        Dim objId As Integer

        Dim m_AltRoot As ISalWindow

        Private m_bTableWindow As Boolean


        ''' <summary>
        ''' Each child grid can have a label window control associated with it.  
        ''' Handle this window in the parent grid
        ''' </summary>
        ''' 
        Private m_lblMyLabel As Elmerio.TD.Runtime.Wpf.Emulation.Label
        ''End label window control support.



        ''' <summary>
        ''' The column handlers for this grid's columns
        ''' </summary>
        Protected m_SalColumnHandler() As SalColumn

        ''' <summary>
        ''' m_intNumColumns stores the number of columns in the grid
        ''' </summary>
        Protected m_intNumColumns As Integer

        ''' <summary>
        ''' m_Datasource stores a reference to the data source
        ''' for this child grid.
        ''' </summary>
        Protected Friend m_Datasource As System.Data.DataTable

        ''' <summary>
        ''' m_ContextRow stores the current "context" row for this grid, that is, the
        ''' current row on which any commands the sal coder executes will act.
        ''' </summary>
        Private m_ContextRow As Integer

        ''' <summary>
        ''' m_intColIndex stores the current column for this grid, that is, the
        ''' current column on which any commands the sal coder executes will act.
        ''' </summary>
        Private m_intColIndex As Integer

        ''' <summary>
        ''' m_blnContextRowInUse is the flag that marks whether
        ''' the current context row is in use or not.
        ''' </summary>
        ''' <remarks>When SAL code is manipulating or accessing the context row, the 
        ''' m_blnContextRowInUse flag is set to True, when it is not, the flag is set to 
        ''' False.  Operations such as the row being highlighted, fill and modify event 
        ''' must not be executed (by the runtime) while the SAL code is
        ''' accessing or manipulating the current context row.</remarks>
        Private m_blnContextRowInUse As Boolean

        ''' <summary>
        ''' m_bNotAnUpdate is the flag that trace whether
        ''' the datagrid.CurrentCellChanging event fired
        ''' was raised for an update or just by clicking
        ''' on a row 
        ''' </summary>
        Private m_bNotAnUpdate As Boolean

        Private m_intRecordSelectorSplit As Integer

        Friend m_bIsValidating As Boolean

        Private m_bClickHasFired As Boolean

        Private m_bScrolling As Boolean

        ''' <summary>
        ''' This var contains the number of row populated in the grid
        ''' </summary>
        Private m_numRowsPopulated As Integer

        '''<summary>
        ''' Lazy populate member vars
        ''' </summary>
        Private m_PopulateHandle As SqlHandle
        Private m_PopulateQuery As SqlStatement
        Private m_blnFillNormal As Boolean
        Private m_blnSetRangeNormal As Boolean
        Private m_blnLazyPopulateDone As Boolean
        Private m_blnCornerClick As Boolean
        Private m_strChangeRowColor() As String
        Private m_RowColorArray As LongArray = New LongArray(0)
        Private m_IsInitialized As Boolean
        Private m_blnAddedFlag As Boolean

        Private m_bFetchRowDoneMode As Boolean = True

        Private m_blnSetValueByCode As Boolean
        Private m_blnHeadClick As Boolean
        Private m_intHeadClickColIndex As Integer
        Private m_intClicksAfterHeadClick As Integer
        Private m_blnCornerDblClick As Boolean
        Private m_bKeyLeftOrRight As Boolean
        Private m_bKeyUpOrDown As Boolean
        Private m_blnSamValidateFired As Boolean
        Private m_ColsAreDynamic As Boolean
        Private m_BaseRowHeight As Double = 0
        Private m_Required As Boolean
        Private m_NoClear As Boolean
        Private m_NoClearEditFlag As Boolean
        Private m_EnableWhenNotNull As Boolean
        Private m_FitPath As Boolean
        Private m_DisplayOnly As Boolean
        Private m_colRowHeader As SalColumn
        Private m_RowNewPicture As Object
        Private m_RowEditedPicture As Object
        Private m_RowMarkDeletedPicture As Object
        Private m_RowUserFlag1Picture As Object
        Private m_RowUserFlag2Picture As Object
        Private m_RowUserFlag3Picture As Object
        Private m_RowUserFlag4Picture As Object
        Private m_RowUserFlag5Picture As Object
        Private m_headerPics As HeaderPicDictionary
        Private m_useHeaderPics As Boolean
        Private m_SetRangeFetchCount As Integer
        Private m_SetRangeMaxRow As Integer
        Private m_upperRowInserted As Boolean
        Private m_bColChangedByCode As Boolean
        Private m_lastSelectedRow As Integer = -1
        ''' <summary>
        ''' Keys are DataRow references, so entries follow a row object rather than its position in
        ''' the view.
        ''' </summary>
        Friend ColumnEditFlagDictionary As Dictionary(Of DataRow, List(Of Integer)) = New Dictionary(Of DataRow, List(Of Integer))()
        Private m_NormalCursor As Cursor
        Private m_DragCursor As Cursor
        Private m_NoDragCursor As Cursor
        Private bPopulated As Boolean = False
        Private originalSplit1Size As Long

#End Region

#Region "Events"

        Public Event Activate As ActivateEventHandler
        Public Event CacheFull As CacheFullEventHandler
        Public Event CaptionDoubleClick As CaptionDoubleClickEventHandler
        Public Event Create As CreateEventHandler
        Public Event CreateComplete As CreateCompleteEventHandler
        Public Event ColumnSelectClick As ColumnSelectClickEventHandler
        Public Event Clicked As ClickedEventHandler
        Public Event CornerClick As CornerClickEventHandler
        Public Event CornerDoubleClick As CornerDoubleClickEventHandler
        Public Event DoubleClicked As DoubleClickedEventHandler
        Public Event DroppingDown As DroppingDownEventHandler
        Public Event EndCellTab As EndCellTabEventHandler
        Public Event FetchedRow As FetchedRowEventHandler
        Public Event FetchRowDone As FetchRowDoneEventHandler
        Public Event FetchDone As FetchDoneEventHandler
        Public Event Destroy As DestroyEventHandler
        Public Event KillFocus As KillFocusEventHandler
        Public Event ReportStart As ReportStartEventHandler
        Public Event ReportFetchInit As ReportFetchInitEventHandler
        Public Event ReportFetchNext As ReportFetchNextEventHandler
        Public Event ReportFinish As ReportFinishEventHandler
        Public Event ReportNotify As ReportNotifyEventHandler
        Public Event RowHeaderClick As RowHeaderClickEventHandler
        Public Event RowHeaderDoubleClick As RowHeaderDoubleClickEventHandler
        Public Event RowSetContext As RowSetContextEventHandler
        Public Event RowValidate As RowValidateEventHandler
        Public Event SetFocus As SetFocusEventHandler
        Public Event Timer As TimerEventHandler
        Public Event Validate As ValidateEventHandler
        Public Event UserEvent As UserEventEventHandler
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
        Public Event AnyEdit As AnyEditEventHandler
        Public Event AppExit As AppExitEventHandler
        Public Event AppStartup As AppStartupEventHandler
        Public Event CloseForm As CloseFormEventHandler
        Public Event CountRows As CountRowsEventHandler
        Public Event DropFiles As DropFilesEventHandler
        Public Event FieldEdit As FieldEditEventHandler
        Public Event Help As HelpEventHandler
        Public Event Print As PrintEventHandler
        Public Event ScrollBar As ScrollBarEventHandler
        Public Event SqlError As SqlErrorEventHandler
        Public Event DragDropped As DragDroppedEventHandler
        Public Event DragCanAutoStart As DragCanAutoStartEventHandler
        Public Event DragStart As DragStartEventHandler
        Public Event DragEnd As DragEndEventHandler
        Public Event DragNotify As DragNotifyEventHandler
        Public Event DragExit As DragExitEventHandler
        Public Event DragMove As DragMoveEventHandler
        Public Event DragEnter As DragEnterEventHandler
        Public Event XMLRowDone As XMLRowDoneEventHandler
        Public Event InitializeColumns As InitializeColumnsEventHandler

#End Region

        Public Sub New()
            MyBase.New()
            AllowDrop = True
            ' Each instance takes the next value of the shared counter, so ids follow creation
            ' order starting at 0.
            objId = nextId
            nextId = nextId + 1
            InitializeSalGrid()
            m_useHeaderPics = True
            m_NormalCursor = Cursors.Arrow
            AddHandler CurrentColumnChanged, AddressOf HandleColChanged
        End Sub

        Private Sub HandleColChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                ' A negative SelectedIndex is ignored by CurrentRowNum, so the context row keeps
                ' its last value.
                CurrentRowNum = SelectedIndex
                Dim uiCol As IDataGridColumn = CType(CurrentColumn, IDataGridColumn)
                ' The flag column and columns with no matching handler resolve to Nothing here.
                SalWindows.SendMsg(GetSalColumn(uiCol), SalWindows.SAM_SetFocus, SalMsgParam.Zero, SalMsgParam.Zero)
            Finally
                ' Reset in Finally so a failed lookup or message still clears the pending focus
                ' state.
                setFocusPending = False
            End Try
        End Sub

        ''' <summary>
        ''' Returns Nothing when there is no column, for the flag column, and when no handler has
        ''' the same ColumnId.
        ''' </summary>
        Private Function GetSalColumn(ByVal uiCol As IDataGridColumn) As SalColumn
            If uiCol Is Nothing OrElse TypeOf uiCol Is FlagColumn Then
                Return Nothing
            End If
            For i As Integer = 1 To Columns.Count
                If ColumnHandler(i).ColumnId = uiCol.ColumnId Then
                    Return ColumnHandler(i)
                End If
            Next
            Return Nothing
        End Function


#Region "Private Methods"

#Region "Initialization"

        ''<summary>
        '' Initializes this grid's style settings
        ''</summary>
        Private Sub InitializeSalGrid()
            Try
                Dim flagCol As FlagColumn = New FlagColumn(Me)
                flagCol.ShowHeaderIcons = True
                ' The flag column must stay at index 0: row flags are read and written in column 0
                ' of the view, checkbox scanning starts at 1, and checkbox handlers are looked up
                ' at grid index minus 1.
                Columns.Insert(0, flagCol)

                'Should always default this to these flags to catch events
                TableFlags = (1 Or 2)

                AddHandler CellValidate, AddressOf OnCellValidating

                AddHandler GridClicked, AddressOf HandleClicked
                AddHandler GridScroll, AddressOf HandleScroll
                AddHandler LostKeyboardFocus, AddressOf HandleKeyboardLostFocus

            Catch ex As System.Exception
                ' A failure is only traced, so construction still completes, possibly without the
                ' flag column or the event handlers.
                SalTrace.WriteLine("SalChildGrid", "InitializeSalGrid", "Exception occured: " & ex.Message, System.Diagnostics.TraceLevel.[Error])
            End Try
        End Sub
#End Region


#Region "Current Row Manipulation"
        Friend Property CurrentRowNum() As Integer
            Get
                Return m_ContextRow
            End Get
            Set(ByVal Value As Integer)
                ' Negative values are ignored and the previous context row is kept, so -1 never
                ' becomes the context row.
                If Value > -1 Then
                    m_ContextRow = Value
                End If
            End Set
        End Property
#End Region
#End Region

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public ReadOnly Property SalProperties() As SalPropertyCollection
            Get
                Return m_SalProperties
            End Get
        End Property
        Private m_SalProperties As New SalPropertyCollection()

        Private Const NO_MAXLENGTH As Integer = -1

        '' default to value higher than 25, or else it'll be set to 100.
        ''
        Private m_FillNormalBlockSize As Long = 100

        Public Property MaxRowsInMemory() As Long
            Get
                Return m_FillNormalBlockSize
            End Get
            Set(ByVal value As Long)
                ' Values of 25 or less are ignored and the previous size is kept: setting 10
                ' leaves the default 100, setting 50 stores 50.
                If value > 25 Then
                    m_FillNormalBlockSize = value
                End If
            End Set
        End Property

        Protected Sub SetAltRoot(ByVal newRoot As ISalWindow)
            m_AltRoot = newRoot
        End Sub

        Public Property LinesPerRow() As Integer Implements ISalGrid.LinesPerRow
            Get
                Return MyBase.LinesPerRow
            End Get
            Set(ByVal Value As Integer)
                MyBase.LinesPerRow = Value
            End Set
        End Property

        Private mLinesPerRow As Integer

        Private mDiscardable As Boolean
        Public Property Discardable As Boolean

            Get
                Return mDiscardable
            End Get
            Set(value As Boolean)
                mDiscardable = value
            End Set
        End Property

#Region "Child Grid Specific Properties"

        Friend ReadOnly Property UpperRowInserted As Boolean
            Get
                Return m_upperRowInserted
            End Get
        End Property

        Friend Property IsTableWindow As Boolean
            Get
                Return m_bTableWindow
            End Get
            Set(ByVal Value As Boolean)
                m_bTableWindow = Value
            End Set
        End Property

        Friend Property FillNormal As Boolean
            Get
                Return m_blnFillNormal
            End Get
            Set(ByVal value As Boolean)
                m_blnFillNormal = value
            End Set
        End Property

        Friend Property SetValueByCode As Boolean
            Get
                Return m_blnSetValueByCode
            End Get
            Set(ByVal value As Boolean)
                m_blnSetValueByCode = value
            End Set
        End Property
        Public Property Label() As Elmerio.TD.Runtime.Wpf.Emulation.Label
            Get
                Return m_lblMyLabel
            End Get
            Set(ByVal Value As Elmerio.TD.Runtime.Wpf.Emulation.Label)
                m_lblMyLabel = Value
            End Set
        End Property

        Public Property LabelName() As String
            Get
                Return m_labelName
            End Get
            Set(value As String)
                m_labelName = value
            End Set
        End Property

        Private m_labelName As String

        Public Property SummaryBar() As Boolean
            Get
                Return ShowColumnFooters
            End Get
            Set(ByVal Value As Boolean)
                ' Every assignment replaces FooterRowStyle with a new empty Style, dropping any
                ' earlier footer style, even when footers are being hidden.
                Dim s As System.Windows.Style = New Style
                FooterRowStyle = s
                ShowColumnFooters = Value
            End Set
        End Property

        Friend Property RowSetContextNoMsg As Boolean
            Get
                Return m_blnRowSetContextNoMsg
            End Get
            Set(value As Boolean)
                m_blnRowSetContextNoMsg = value
            End Set
        End Property

        Private m_blnRowSetContextNoMsg As Boolean

        ''' <summary>
        ''' The frozen count includes the flag column, so LockedColumns 2 freezes 3 grid columns,
        ''' and a FrozenColumnCount of 0 reads back as -1.
        ''' </summary>
        Public Property LockedColumns() As Long Implements ISalGrid.LockedColumns
            Get
                Return FrozenColumnCount - 1
            End Get
            Set(ByVal Value As Long)
                FrozenColumnCount = CInt(Value + 1)
            End Set
        End Property

        <Browsable(True)>
        Public Property FetchRowDoneMode() As Boolean
            Get
                Return m_bFetchRowDoneMode
            End Get
            Set(ByVal Value As Boolean)
                m_bFetchRowDoneMode = Value
            End Set
        End Property

        Default Public ReadOnly Property ColumnHandler(ByVal strColumn As String) As SalColumn
            Get
                For i As Integer = 0 To (Columns.Count - 1)
                    ' Names compare case-insensitively, by position in the data table's columns. A
                    ' match also stores its index in m_intColIndex; no match returns Nothing and
                    ' leaves m_intColIndex unchanged.
                    If UCase$(strColumn) = UCase$(DataTable.Columns(i).ColumnName) Then
                        m_intColIndex = i
                        Return ColumnHandler(i)
                    End If
                Next
                Return Nothing
            End Get
        End Property

        '' Need access to the datatable/datasource
        Protected Friend Property NumColumns() As Long
            Get
                Return Columns.Count
            End Get
            Set(ByVal Value As Long)
                m_intNumColumns = CInt(Value)
                ' ReDim with n allocates indexes 0 to n, so setting 4 gives five slots. Existing
                ' handlers are discarded because Preserve is not used, and the getter reports
                ' Columns.Count, not this value.
                ReDim m_SalColumnHandler(m_intNumColumns)
            End Set
        End Property

        Protected Friend Property DataSourceVariable() As System.Data.DataTable
            Get
                Return Nothing
            End Get
            Set(ByVal value As System.Data.DataTable)

            End Set
        End Property

        Protected Friend ReadOnly Property DataTable() As DataTable
            Get
                If (ItemsSource Is Nothing) Then

                    Return Nothing
                Else
                    ' ItemsSource must be a DataView; any other source throws InvalidCastException
                    ' here.
                    Return CType(ItemsSource, DataView).Table
                End If
            End Get
        End Property


        '' Grid specific properties (logic for how rows are displayed).
        '' Field picture for "new rows"
        '' 
        Protected Friend Property RowNewPicture() As Object
            Get
                Return m_RowNewPicture
            End Get
            Set(ByVal Value As Object)
                m_RowNewPicture = Value
            End Set
        End Property

        '' Field picture for "edited rows"
        '' 
        Protected Friend Property RowEditedPicture() As Object
            Get
                Return m_RowEditedPicture
            End Get
            Set(ByVal Value As Object)
                m_RowEditedPicture = Value
            End Set
        End Property

        '' Field picture for "mark deleted rows"
        '' 
        Protected Friend Property RowMarkDeletedPicture() As Object
            Get
                Return m_RowMarkDeletedPicture
            End Get
            Set(ByVal Value As Object)
                m_RowMarkDeletedPicture = Value
            End Set
        End Property

        '' Field picture for "User Flag1"
        '' 
        Protected Friend Property RowUserFlag1Picture() As Object
            Get
                Return m_RowUserFlag1Picture
            End Get
            Set(ByVal Value As Object)
                m_RowUserFlag1Picture = Value
            End Set
        End Property

        '' Field picture for "User Flag2"
        '' 
        Protected Friend Property RowUserFlag2Picture() As Object
            Get
                Return m_RowUserFlag2Picture
            End Get
            Set(ByVal Value As Object)
                m_RowUserFlag2Picture = Value
            End Set
        End Property

        '' Field picture for "User Flag3"
        '' 
        Protected Friend Property RowUserFlag3Picture() As Object
            Get
                Return m_RowUserFlag3Picture
            End Get
            Set(ByVal Value As Object)
                m_RowUserFlag3Picture = Value
            End Set
        End Property

        '' Field picture for "User Flag4"
        '' 
        Protected Friend Property RowUserFlag4Picture() As Object
            Get
                Return m_RowUserFlag4Picture
            End Get
            Set(ByVal Value As Object)
                m_RowUserFlag4Picture = Value
            End Set
        End Property

        '' Field picture for "User Flag5"
        '' 
        Protected Friend Property RowUserFlag5Picture() As Object
            Get
                Return m_RowUserFlag5Picture
            End Get
            Set(ByVal Value As Object)
                m_RowUserFlag5Picture = Value
            End Set
        End Property


        '' Indicated if the columns were created
        Private m_blnColsCreateMsgDone As Boolean

        'Indicates if the dropDownSelection is made
        Private m_bDropDownSelection As Boolean

#End Region

        Public ReadOnly Property ContextMenuColumnIndex() As Integer
            Get
                Return m_ContextMenuColumnIndex
            End Get
        End Property

        ''' <summary>
        ''' Stays -1 until SetContextMenuColumnIndex is called.
        ''' </summary>
        Private m_ContextMenuColumnIndex As Integer = -1

        Friend Sub SetContextMenuColumnIndex(indx As Integer)
            m_ContextMenuColumnIndex = indx
        End Sub

        Private m_bActiveCellClicked As Boolean
        Private m_ButtonClicked As MouseButtons
        Private m_ShowDefaultContextMenu As Boolean = True
        Private m_HasCustomMenu As Boolean


        Friend Property TableFlags() As Integer
            Get
                Return m_intTableFlags
            End Get
            Set(ByVal Value As Integer)
                m_intTableFlags = Value
            End Set
        End Property

        Private m_intTableFlags As Integer

        Friend Property RowHeaderFlags() As Integer
            Get
                Return m_intRowHeaderFlags
            End Get
            Set(ByVal Value As Integer)
                m_intRowHeaderFlags = Value
            End Set
        End Property
        Private m_intRowHeaderFlags As Integer

        Protected Friend ReadOnly Property MyColumns() As SalColumn()
            Get
                Return Me.m_SalColumnHandler
            End Get
        End Property
#Region "Check box column Utils"
        Private Sub GetCheckboxColumnIndexes(ByVal checkBoxColumnIndexes As Collection, ByVal strIntos As String)
            Dim strArray() As String
            ' The list is split on commas only, with no trimming, and each name must equal a
            ' column's BindingPath exactly, case included: "A,B" matches a column bound to "B",
            ' but "A, B" does not.
            strArray = strIntos.Split(New Char() {","c})


            '' For each column in the grid except the flag column
            '' AND starting with the 2nd column (1).
            ''
            '' If it is a check box column then test its name against the intos.
            ''
            '' if it matches one of the intos then add the column IDX to the
            '' collections.
            ''
            ''

            ''Handle the case where we have a flags column.
            ''
            Dim colStrt As Integer = 1
            Dim colEnd As Integer = Columns.Count - 1

            Dim i As Integer
            ' Starts at 1 to skip the flag column at index 0. The collected indexes are grid
            ' indexes, so they still count the flag column.
            For i = colStrt To colEnd
                If TypeOf Columns.Item(i) Is CheckBoxColumn Then
                    For Each var As String In strArray
                        If var = CType(Columns(i), IDataGridColumn).BindingPath Then
                            checkBoxColumnIndexes.Add(i)
                            ' Stops at the first match, so a column named twice in the list is
                            ' added only once.
                            Exit For
                        End If
                    Next
                End If
            Next
        End Sub


        'Update all the strings to numbers.
        ''
        Private Sub ProcessCheckboxValues(ByVal newRowVals() As Object, ByVal checkBoxColumnIndexes As Collection)

            ' Rewrites the checkbox cells of newRowVals in place. Index 0 of newRowVals is the
            ' flag column, so the handler for cell colNum is colNum - 1. Type 5 columns get "true"
            ' or "false", type 3 columns get 1L or 0L, and any other type is only traced and keeps
            ' its value.
            Dim colNum As Integer
            Dim blnIgnoreCase As Boolean
            Dim strCheckValue As String
            Dim strNewCheckValue As String
            Dim strUnCheckValue As String

            'Next get the list of column index in a collection for all 
            'check box columns
            '
            For Each colNum In checkBoxColumnIndexes
                ' An exception on one column is swallowed, leaving that cell as it was, and the
                ' loop goes on with the next column.
                Try
                    '' Case 1: Is the check box STRING checked
                    'IDX - 1 for flag column
                    If newRowVals(colNum) Is DBNull.Value AndAlso m_SalColumnHandler(colNum - 1).TranslateNulls Then

                        '' Set to unchecked, (translated) nulls always map to UnChecked
                        '' double check the database type though.

                        Select Case m_SalColumnHandler(colNum - 1).DataType

                            Case SalWindows.DT_String
                                newRowVals(colNum) = "false"
                            Case SalWindows.DT_Number
                                newRowVals(colNum) = 0L

                            Case Else
                                SalTrace.WriteLine("SalChildGrid", "ProcessCheckBoxValues", _
                                                   "Unexpected DatatType encountered", TraceLevel.Warning)
                        End Select

                    Else ' not null

                        ' A null that is not translated stays DBNull; only non-null values are
                        ' compared with the check value.
                        If Not newRowVals(colNum) Is DBNull.Value Then

                            ' cell is not null (but adhoc query could be way out of sync with form fields, i.e. return null column for
                            ' checkbox not coded for LSNL. IGNORE...)

                            '' Setup some variables to make an in-line decision.
                            ''
                            strNewCheckValue = newRowVals(colNum).ToString

                            strCheckValue = m_SalColumnHandler(colNum - 1).CheckBoxValue
                            strUnCheckValue = m_SalColumnHandler(colNum - 1).UnCheckBoxValue
                            blnIgnoreCase = m_SalColumnHandler(colNum - 1).IgnoreCase

                            '' Microsoft bug: they trim the values for us but then don't trim user typed
                            '' value before calling this.
                            ''

                            '' Is the current value of this cell the same as the CheckBoxValue
                            ''
                            If strNewCheckValue = strCheckValue OrElse (blnIgnoreCase AndAlso (strNewCheckValue.ToUpper() = strCheckValue.ToUpper())) Then

                                ' The match is exact, or case-insensitive when IgnoreCase is set,
                                ' and neither side is trimmed. With CheckBoxValue "Y" and
                                ' IgnoreCase, "y" becomes 1L on a type 3 column, while "Y " does
                                ' not match.
                                Select Case m_SalColumnHandler(colNum - 1).DataType
                                    Case SalWindows.DT_String
                                        newRowVals(colNum) = "true"
                                    Case SalWindows.DT_Number
                                        newRowVals(colNum) = 1L

                                    Case Else
                                        SalTrace.WriteLine("SalChildGrid", "ProcessCheckBoxValues", _
                                                           "Unexpected DatatType encountered", TraceLevel.Warning)
                                End Select


                            Else '' not the check value

                                ' Every value other than the check value maps to unchecked,
                                ' including the unchecked value itself and any unrelated text.
                                Select Case m_SalColumnHandler(colNum - 1).DataType
                                    Case SalWindows.DT_String
                                        newRowVals(colNum) = "false"
                                    Case SalWindows.DT_Number
                                        newRowVals(colNum) = 0L
                                    Case Else
                                        SalTrace.WriteLine("SalChildGrid", "ProcessCheckBoxValues", _
                                                           "Unexpected DatatType encountered", TraceLevel.Warning)
                                End Select

                            End If

                        End If

                    End If
                Catch ex As Exception
                End Try
            Next
        End Sub

#End Region

#Region "Create or Destroy Column Controls"
        Private Function BindColumns() As Boolean

            m_intNumColumns = Columns.Count

            Return True
        End Function

        ''*************************************************
        '' Method: CreateMsgToColumns
        ''
        '' This method sends a message to
        '' our columns telling them to create themselves
        ''*************************************************
        Private Function CreateMsgToColumns() As Boolean
            If m_SalColumnHandler Is Nothing Then
                Return True
            End If
            Dim intCnt As Integer
            Dim col As SalColumn

            '' If the Columns property is set on this child grid, send a create msg to each one
            For intCnt = 0 To UBound(m_SalColumnHandler)
                col = m_SalColumnHandler(intCnt)
                If Not col Is Nothing Then
                    ' Runtime columns get no create message, while DestroyMsgToColumns sends a
                    ' destroy message to every non-null entry, runtime columns included.
                    If col.IsRunTimeColumn Then
                        'and do nothing - on flag column here
                        col = Nothing
                    Else
                        SalWindows.SendMsg(col, SalWindows.SAM_Create, 0, SalMsgParam.Zero)
                        col = Nothing
                    End If
                End If
            Next

        End Function

        Private Function DestroyMsgToColumns() As Boolean
            '' If the Columns property is set on this child grid, send a destroy msg to each one
            If Not (m_SalColumnHandler Is Nothing) Then
                For intCnt As Integer = 0 To UBound(m_SalColumnHandler)
                    Dim col As SalColumn = m_SalColumnHandler(intCnt)
                    If Not col Is Nothing Then
                        ' Empty slots in the handler array are skipped.
                        SalWindows.SendMsg(col, SalWindows.SAM_Destroy, 0, SalMsgParam.Zero)
                    End If
                Next
            End If
        End Function

#End Region

        Friend Function AddRowFlags(ByVal intRow As Int64, ByVal intFlags As Int64) As Boolean

            Try
                '' A user might try to do SetRowFlags AFTER the grid has dynamically changed
                '' it's columns, but the underlying schema tables weren't actually changed.
                '' in this case any new columns will be missing.  so check to make sure that
                '' the column index we need to store the flags value in, actually exists before
                '' we try to access it.
                '' 
                Dim intCurFlag As Integer
                Dim varNewFlag As Object
                Dim intFlagsAsInt As Integer

                ' An intRow outside the Integer range throws here, before the range check; the
                ' Catch logs it and the function returns False.
                intCurFlag = CType(intRow, Integer)

                ' Row flags live in column 0 of the default view. A negative row returns True
                ' without touching any data.
                If intRow > -1 AndAlso intRow <= RowCount - 1 Then
                    '' First set the flags for the indicated row
                    ''
                    varNewFlag = DataTable.DefaultView.Item(CInt(intRow))(0)

                    If IsDBNull(varNewFlag) Then

                        ' A null flag cell takes intFlags as it is, with no overlap test, and the
                        ' call returns True.
                        DataTable.DefaultView.Item(CInt(intRow))(0) = CType(intFlags, Int64)

                    Else
                        If TypeOf varNewFlag Is String Then
                            ' A flag stored as text must parse as an Integer; otherwise the row is
                            ' left unchanged and False is returned.
                            If Integer.TryParse(CType(varNewFlag, String), intFlagsAsInt) = False Then
                                Return False
                            End If
                        Else
                            intFlagsAsInt = CInt(varNewFlag)
                        End If
                        ' Flags are added only when none of the requested bits is set yet. If any
                        ' bit overlaps, nothing changes and False is returned: a stored 5 with
                        ' intFlags 4 returns False, while intFlags 2 stores 7.
                        If ((intFlagsAsInt And intFlags) = 0) Then
                            ' m_blnAddedFlag is True only while the combined value is written; the
                            ' Finally block resets it even if the write throws.
                            m_blnAddedFlag = True
                            DataTable.DefaultView.Item(CInt(intRow))(0) = CType((intFlagsAsInt Or intFlags), Int64)
                            m_blnAddedFlag = False
                        Else
                            Return False
                        End If
                    End If
                    ' AcceptChanges marks the row Unchanged, so adding a flag does not leave the
                    ' row with a pending edit of its own.
                    DataTable.DefaultView.Item(CInt(intRow)).Row.AcceptChanges()
                    Return True
                Else
                    Return True
                    '' Then the row is after all rows currently in the datasource and
                    '' nothing happens.  Flag needs to be set in Fill before
                    '' getting passed to the client, so the delta's will be OK then.
                End If
            Catch ex As Exception
                SalTrace.WriteLine("SalChildGrid", "AddRowFlags", _
                                   "Exception occured: " & ex.Message, TraceLevel.Error)
            Finally
                m_blnAddedFlag = False
            End Try
        End Function

        Private Function ClearRowFlags(ByVal intRow As Int64, ByVal intFlags As Int64) As Boolean
            Dim intCurFlag As Integer
            Try
                Dim varNewFlag As Object

                ' The upper bound here is RowCount - 1. A row outside this range, or any
                ' exception, falls through and returns False, the Boolean default.
                If intRow > -1 AndAlso intRow <= RowCount - 1 Then
                    '' First set the flags for the indicated row
                    ''
                    varNewFlag = DataTable.DefaultView.Item(CInt(intRow))(0)

                    ' A null flag cell has no bits to clear, so the call returns False and the row
                    ' is left as it is.
                    If Not IsDBNull(varNewFlag) Then
                        ' Clears only the given bits and keeps the rest: a stored 7 cleared with
                        ' intFlags 2 becomes 5. The result is held in an Integer, so a value
                        ' outside the Integer range throws and is logged by the Catch below.
                        intCurFlag = CType(varNewFlag, Int64) And Not intFlags
                        DataTable.DefaultView.Item(CInt(intRow))(0) = intCurFlag
                        If (intFlags And 8192) <> 0 Then  '' If hidden flag is cleared make the row visible
                            Dim row As UIElement = GetRow(CInt(intRow))
                            row.Visibility = Visibility.Visible
                        End If
                        ' Clearing bit 4 also clears the row's column edit flags, whatever other
                        ' bits are cleared with it.
                        If (intFlags And 4) = 4 Then
                            ClearColumnEditFlag(CInt(intRow), -1)
                        End If
                        Return True
                    Else
                        Return False
                    End If
                End If
            Catch ex As Exception
                SalTrace.WriteLine("SalChildGrid", "ClearRowFlags", _
                                  "Exception occured: " & ex.Message, TraceLevel.Error)
            End Try
        End Function

    End Class
End Namespace
