' Turns the emulation layer's mouse, keyboard and focus events on a child grid into SAL-style
' messages, sent with SalWindows.SendMsg to the grid and, when a data column (Col > 0) is
' involved, to that column's window as well. OnHeadClick records header and corner clicks in
' flags, and OnCellClick clears them; OnClick and OnDoubleClick read these flags to choose between
' column-select, caption, corner, row-header and plain click messages. OnMouseDown may start the
' auto-drag timer, and OnMouseUp clears it. OnMouseUp also stores m_bActiveCellClicked for
' OnDoubleClick and sets m_ShowDefaultContextMenu, which HeaderContextMenu reads. Option Strict
' Off lets event arguments be narrowed to specific types by plain assignment.
Option Strict Off
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports Telerik.Windows.Controls.GridView
Imports Elmerio.TD.Runtime.Wpf.Emulation.DataGrid
Imports Telerik.Windows.Controls
Imports Elmerio.TD.Runtime.SalSystem
Imports System.Windows.Input
Imports Elmerio.TD.Common
Namespace Windows
Partial Public Class SalChildGrid
    Inherits ExtendedDataGrid
    Implements IMessageable, ISalParentWindow, ISalGrid, Elmerio.TD.Runtime.SalSystem.IVarLookupTopLevel, ISalDragDrop



#Region "Declarations"
#End Region


#Region "Methods called in response to events passed from the emulation layer"


    ''' <summary>
    ''' The header flag is cleared before the base handler runs, so it is True afterwards only if it
    ''' was set again while the base ran, as OnHeadClick does.
    ''' </summary>
    Public Overrides Sub OnClick(ByVal e As EventArgs)
        ' Implicit narrowing allowed by Option Strict Off; only the row-header branch (Case 0)
        ' reads ChangedButton from it.
        Dim MouseEvent As System.Windows.Input.MouseButtonEventArgs = e
        Try
            m_blnHeadClick = False
            MyBase.OnClick(e)
            If m_blnHeadClick Then
                ' Counts the passes that still see the header flag. OnHeadClick resets the count
                ' to 0, so a second such pass without a new header click drops the header state
                ' and the click is handled as an ordinary cell click.
                m_intClicksAfterHeadClick += 1
                If m_intClicksAfterHeadClick > 1 Then
                    m_blnHeadClick = False
                    m_intHeadClickColIndex = -1
                    m_intClicksAfterHeadClick = 0
                End If
            End If

            Dim curRowNum As Long = CurrentRowNum
            Dim curColNum As Long ' for scoping purposes, put this outside the select case
            ' set to the header click column index if header click, else Col
            If m_blnHeadClick Then
                curColNum = m_intHeadClickColIndex
                ' A header click on a column other than the current one first sends SAM_SetFocus
                ' to the grid.
                If curColNum <> Col Then
                    SalWindows.SendMsg(Me, SalWindows.SAM_SetFocus, SalMsgParam.Zero, SalMsgParam.Zero)
                End If
            Else
                curColNum = Col
            End If

            ' Positive numbers are data columns, 0 is the row header, and -1 arrives when Col or
            ' the cleared header index is -1.
            Select Case curColNum
                Case Is > 0
                    ' Column messages need a current row and must not be part of a corner click.
                    If CurrentRowNum <> -1 AndAlso Not m_blnCornerClick Then
                        Dim columnChildGrid As SalColumn = GetColumnWindow(curColNum, 1)
                        If columnChildGrid IsNot Nothing Then
                            ' A header click sends SAM_ColumnSelectClick to the column instead of
                            ' click messages only when the 128 bit of TableFlags is set.
                            If m_blnHeadClick AndAlso (TableFlags And 128) <> 0 Then
                                SalWindows.SendMsg(columnChildGrid, SalWindows.SAM_ColumnSelectClick, 0, curRowNum)
                            Else
                                ' The column gets SAM_Click before the grid, and both carry the
                                ' current row number in lParam.
                                SalWindows.SendMsg(columnChildGrid, SalWindows.SAM_Click, 0, curRowNum)
                                SalWindows.SendMsg(Me, SalWindows.SAM_Click, 0, curRowNum)
                            End If
                        Else
                            ' column child grid does not exist - we only have one click firing for the entire grid, let
                            ' the column return default handling so we don't double fire.
                            SalWindows.SendMsg(Me, SalWindows.SAM_Click, 0, curRowNum)
                        End If
                    End If
                Case -1
                    ' With a current row this counts as a row-header click; with no current row
                    ' (-1) it is reported as a corner click instead.
                    If CurrentRowNum > -1 AndAlso Not m_blnCornerClick Then
                        SalWindows.SendMsg(Me, SalWindows.SAM_RowHeaderClick, 0, curRowNum)
                    ElseIf CurrentRowNum = -1 Then
                        SalWindows.SendMsg(Me, SalWindows.SAM_CornerClick, 0, curRowNum)
                    End If
                Case 0
                    ' A right-button press on the row header sends no SAM_RowHeaderClick.
                    If CurrentRowNum > -1 AndAlso Not m_blnCornerClick AndAlso MouseEvent.ChangedButton <> System.Windows.Input.MouseButton.Right Then
                        SalWindows.SendMsg(Me, SalWindows.SAM_RowHeaderClick, 0, curRowNum)
                    End If
            End Select
            ' The corner flag from OnHeadClick(0) fires SAM_CornerClick once and is cleared here;
            ' m_blnCornerDblClick stays set so that OnDoubleClick can use it.
            If m_blnCornerClick Then
                SalWindows.SendMsg(Me, SalWindows.SAM_CornerClick, 0, SalMsgParam.Zero)
                m_blnCornerClick = False
            End If
            m_bClickHasFired = True
        Catch ex As Exception
            ' Exceptions are traced and swallowed, so a failing handler never stops event
            ' processing.
            SalTrace.WriteLine("SalChildGrid", "OnClick", "Exception occurred: " & ex.Message, TraceLevel.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Sends the raw button double-click first, then updates the current row, then sends
    ''' SAM_DoubleClick to the column, and finally sends exactly one grid-level double-click message
    ''' chosen by the click flags.
    ''' </summary>
    Public Overrides Sub OnDoubleClick(ByVal e As EventArgs)
        MyBase.OnDoubleClick(e)
        Dim curColNum As Long
        Dim RowNum As Integer
        Dim RowIndex As Integer = Nothing
        Dim ColListChild As SalColumn = Nothing
        Dim mouseEvent As Wpf.Emulation.MouseEventArgs = e
        Try
            ' Uses the stored m_ButtonClicked rather than the event argument to decide which
            ' button was double-clicked.
            If (m_ButtonClicked = Wpf.Emulation.MouseButtons.Left) Then
                ' left button
                If Col > 0 AndAlso m_bActiveCellClicked AndAlso Not CType(Columns(CType(Col, Integer)), IDataGridColumn).IsFrozen Then
                    ' The column handler gets WM_LBUTTONDBLCLK only when the active cell itself
                    ' was clicked (m_bActiveCellClicked, set in OnMouseUp) in a non-frozen data
                    ' column; otherwise the grid gets it.
                    SalWindows.SendMsg(Me.ColumnHandler(Col), SalWindows.WM_LBUTTONDBLCLK)
                Else
                    SalWindows.SendMsg(Me, SalWindows.WM_LBUTTONDBLCLK)
                End If
            ElseIf (m_ButtonClicked = Wpf.Emulation.MouseButtons.Right) Then
                ' right button
                If Col > 0 AndAlso m_bActiveCellClicked AndAlso Not CType(Columns(CType(Col, Integer)), IDataGridColumn).IsFrozen Then
                Else
                    ' For the right button, a double-click on the active cell of a non-frozen
                    ' column sends nothing.
                    SalWindows.SendMsg(Me, SalWindows.WM_RBUTTONDBLCLK)
                End If
            End If

            ' When nothing is selected, RowNum keeps the Integer default 0, so the later messages
            ' carry row 0.
            If (Me.SelectedIndex >= 0) Then
                RowNum = Me.SelectedIndex
                Me.CurrentRowNum = RowNum
            End If

            curColNum = Col
            If (curColNum > 0) Then
                If (RowNum > -1) Then
                    ' In a frozen column, flag 2 is cleared from every row, and any such row is
                    ' removed from SelectedRows. Then only the current selected index is added
                    ' back and flagged, so a single row is left selected.
                    If CType(Columns(CType(Col, Integer)), IDataGridColumn).IsFrozen Then
                        For i As Integer = 0 To Me.RowCount
                            If RowHasFlags(i, 2) Then
                                ClearRowFlags(i, 2)
                                If (Me.SelectedRows.Count > 0) Then
                                    If (IsRowInCollection(i, RowIndex)) Then
                                        Me.SelectedRows.RemoveAt((RowIndex))
                                    End If
                                End If
                            End If
                        Next
                        AddSelectedIndex(Me.SelectedIndex)
                        AddRowFlags(Me.SelectedIndex, 2)
                    End If
                End If
                ' The column window is looked up only when the column has a handler; otherwise no
                ' column double-click is sent.
                If Me.ColumnHandler(curColNum) IsNot Nothing Then
                    ColListChild = GetColumnWindow(Col, 1)
                End If
                If (ColListChild IsNot Nothing) Then
                    SalWindows.SendMsg(ColListChild, SalWindows.SAM_DoubleClick, 0, RowNum)
                End If
            End If

            ' Walks up the visual tree from the element that received the click to find the grid
            ' cell, if any.
            Dim cellVisual As GridViewCell = Utils.FindVisualParent(Of GridViewCell)(CType(mouseEvent.OriginalSource, System.Windows.FrameworkElement))
            ' Order of precedence: a double-click on a non-flag cell wins, then a header, then the
            ' corner, then the row header, with plain SAM_DoubleClick as the fallback.
            If cellVisual IsNot Nothing AndAlso Not TypeOf cellVisual.Column Is FlagColumn Then
                SalWindows.SendMsg(Me, SalWindows.SAM_DoubleClick, 0, RowNum)
            ElseIf m_blnHeadClick Then
                ' The header column index is copied before the header state is reset, because the
                ' reset sets it to -1.
                Dim clickColIndex As Integer = m_intHeadClickColIndex
                m_blnHeadClick = False
                m_intHeadClickColIndex = -1
                m_intClicksAfterHeadClick = 0

                '* Fetch the child grid in the selected column.
                ColListChild = Me.ColumnHandler(clickColIndex)
                If ColListChild IsNot Nothing Then
                    ' The grid is told first and the column second, and both receive the column as
                    ' wParam.
                    SalWindows.SendMsg(Me, SalWindows.SAM_CaptionDoubleClick, ColListChild, SalMsgParam.Zero)
                    SalWindows.SendMsg(ColListChild, SalWindows.SAM_CaptionDoubleClick, ColListChild, SalMsgParam.Zero)
                End If
            ElseIf m_blnCornerDblClick Then
                m_blnCornerDblClick = False
                ' Clears the corner flag that OnHeadClick set, so the next double-click is not
                ' taken for a corner one.
                SalWindows.SendMsg(Me, SalWindows.SAM_CornerDoubleClick, curColNum, RowNum)
            ElseIf Col = 0 AndAlso Me.SelectedIndex >= 0 Then
                ' Col 0 with a selected row means the row header was double-clicked.
                SalWindows.SendMsg(Me, SalWindows.SAM_RowHeaderDoubleClick, 0, RowNum)
            Else
                SalWindows.SendMsg(Me, SalWindows.SAM_DoubleClick, 0, RowNum)
            End If
        Catch ex As Exception
            SalTrace.WriteLine("SalChildGrid", "OnDoubleClick", "Exception occurred: " & ex.Message, TraceLevel.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Clears all header and corner state, so the next OnClick or OnDoubleClick treats the event as
    ''' a cell click.
    ''' </summary>
    Public Overrides Sub OnCellClick(ByVal e As System.EventArgs)
        m_blnCornerClick = False
        m_blnCornerDblClick = False
        m_blnHeadClick = False
    End Sub


    ''' <summary>
    ''' Column index 0 is the corner cell, which sets both corner flags. Any other index records the
    ''' header column and restarts the count that OnClick uses to expire the header state.
    ''' </summary>
    Public Overrides Sub OnHeadClick(ByVal e As System.EventArgs, ByVal colIndex As Integer)
        MyBase.OnHeadClick(e, colIndex)
        If colIndex = 0 Then
            m_blnCornerClick = True
            m_blnCornerDblClick = True
        Else
            m_blnCornerClick = False
            m_blnCornerDblClick = False
            m_blnHeadClick = True
            m_intHeadClickColIndex = colIndex
            m_intClicksAfterHeadClick = 0
        End If
    End Sub


    Public Overrides Sub OnKeyDown(ByVal e As Wpf.Emulation.KeyEventArgs)
        ' The direction flags describe only the most recent key and are cleared again in OnKeyUp.
        If e.KeyCode = Keys.Right OrElse e.KeyCode = Keys.Left Then
            m_bKeyLeftOrRight = True
        Else
            m_bKeyLeftOrRight = False
        End If
        If e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then
            m_bKeyUpOrDown = True
        Else
            m_bKeyUpOrDown = False
        End If
        MyBase.OnKeyDown(e)
        ' WM_KEYDOWN goes to exactly one target, the enabled handler of the current data column if
        ' there is one, and the grid otherwise. The key value travels in wParam.
        If Me.Col > 0 AndAlso Me.ColumnHandler(Me.Col) IsNot Nothing AndAlso Me.ColumnHandler(Me.Col).Enabled Then
            SalWindows.SendMsg(Me.ColumnHandler(Me.Col), SalWindows.WM_KEYDOWN, CType(e.KeyValue, Long), SalMsgParam.Zero)
        Else
            SalWindows.SendMsg(Me, SalWindows.WM_KEYDOWN, CType(e.KeyValue, Long), SalMsgParam.Zero)
        End If
    End Sub

    ''' <summary>
    ''' WM_CHAR always reaches the grid first, and then the current column, whose reply can stop the
    ''' key from reaching the base handler.
    ''' </summary>
    Public Overrides Sub OnKeyPress(ByVal e As Wpf.Emulation.KeyEventArgs)
        Dim MsgResult As Object
        Dim ColumnOfChild As SalColumn
        SalWindows.SendMsg(Me, SalWindows.WM_CHAR, CType(Asc(e.KeyChar), Long), SalMsgParam.Zero)
        If Me.Col > 0 Then
            'Send the key press to the child's column handler, if any
            ColumnOfChild = GetColumnWindow(Me.Col, 1)
            MsgResult = SalWindows.SendMsg(ColumnOfChild, SalWindows.WM_CHAR, CType(Asc(e.KeyChar), Long), SalMsgParam.Zero)
            If (MsgResult IsNot Nothing) Then
                ' A Boolean or numeric reply from the column consumes any key except Tab and skips
                ' the base handler.
                If (Not e.KeyCode = Keys.Tab AndAlso (TypeOf MsgResult Is Boolean OrElse IsNumeric(MsgResult))) Then
                    e.Handled = True
                    Return
                End If
            Else
                ' With no reply, a checkbox column swallows every key except Tab and Space.
                If (ColumnOfChild IsNot Nothing AndAlso TypeOf ColumnOfChild.m_MySalColumn Is CheckBoxColumn AndAlso Not (e.KeyCode = Keys.Tab OrElse e.KeyCode = Keys.Space)) Then
                    e.Handled = True
                    Return
                ElseIf ColumnOfChild IsNot Nothing Then
                    ' Marks the column as being edited; OnKeyUp clears the mark again.
                    ColumnOfChild.m_bUserEditing = True
                End If
            End If
        End If
        MyBase.OnKeyPress(e)
    End Sub

    Public Overrides Sub OnKeyUp(ByVal e As Wpf.Emulation.KeyEventArgs)
        ' Direction flags are reset before the base handler runs and before any messages are sent.
        m_bKeyLeftOrRight = False
        m_bKeyUpOrDown = False
        MyBase.OnKeyUp(e)
        If Me.Col > 0 Then
            ' After an up or down arrow moves the row, the new row is announced as a SAM_Click
            ' carrying SelectedIndex; in a non-frozen column the column window is told before the
            ' grid.
            If e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then
                Dim bModeFrozen As Boolean = CType(Columns(CType(Me.Col, Integer)), IDataGridColumn).IsFrozen

                If Not bModeFrozen Then
                    'UnFrozen Mode
                    SalWindows.SendMsg(GetColumnWindow(Me.Col, 1), SalWindows.SAM_Click, 0, Me.SelectedIndex)
                End If
                SalWindows.SendMsg(Me, SalWindows.SAM_Click, 0, Me.SelectedIndex)
                ' In a frozen column, the newly selected row is added to the selection instead of
                ' being sent to the column.
                If bModeFrozen Then
                    AddSelectedIndex(Me.SelectedIndex)
                End If
            End If
        ElseIf Me.Col = 0 Then
            ' For the row-header column, an arrow key only extends the selection when that column
            ' is frozen.
            If (e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down) AndAlso CType(Columns(CType(Me.Col, Integer)), IDataGridColumn).IsFrozen Then
                AddSelectedIndex(Me.SelectedIndex)
            End If
        End If

        ' WM_KEYUP follows the same routing as WM_KEYDOWN in OnKeyDown.
        If Me.Col > 0 AndAlso Me.ColumnHandler(Me.Col) IsNot Nothing AndAlso Me.ColumnHandler(Me.Col).Enabled Then
            SalWindows.SendMsg(Me.ColumnHandler(Me.Col), SalWindows.WM_KEYUP, CType(e.KeyValue, Long), SalMsgParam.Zero)
        Else
            SalWindows.SendMsg(Me, SalWindows.WM_KEYUP, CType(e.KeyValue, Long), SalMsgParam.Zero)
        End If
        ' Ends the editing state set in OnKeyPress once the key is released.
        If Me.Col > 0 AndAlso Me.ColumnHandler(Me.Col) IsNot Nothing Then
            Me.ColumnHandler(Me.Col).m_bUserEditing = False
        End If
    End Sub

    Public Overrides Sub OnLeave(ByVal e As System.EventArgs)
        Dim ColumnChildGrid As SalColumn
        Try
            MyBase.OnLeave(e)
            ' SAM_KillFocus carries in wParam the control that will get focus. If focus is still
            ' reported on this grid, it uses NextControlToGetFocus (recorded by OnMouseEnter);
            ' otherwise it uses the currently focused window, or Zero when there is none.
            SalWindows.SendMsg(Me, SalWindows.WM_KILLFOCUS, hwnd, SalMsgParam.Zero, False)
            If (SalWindows.GetFocus() Is Me) Then
                If SalManagedForm.NextControlToGetFocus Is Nothing Then
                    SalWindows.SendMsg(Me, SalWindows.SAM_KillFocus, SalMsgParam.Zero, SalMsgParam.Zero)
                Else
                    SalWindows.SendMsg(Me, SalWindows.SAM_KillFocus, SalManagedForm.NextControlToGetFocus, SalMsgParam.Zero)
                End If
            Else
                If SalWindows.GetFocus Is Nothing Then
                    SalWindows.SendMsg(Me, SalWindows.SAM_KillFocus, SalMsgParam.Zero, SalMsgParam.Zero)
                Else
                    SalWindows.SendMsg(Me, SalWindows.SAM_KillFocus, SalWindows.GetFocus, SalMsgParam.Zero)
                End If
            End If
            ' When a data column is current, this value is replaced just below, so
            ' LastControlWithFocus ends up as the column window.
            SalManagedForm.LastControlWithFocus = Me

            If Me.Col > 0 Then
                ' also send the KILL_FOCUS message to the column,
                ColumnChildGrid = Me.GetColumnWindow(Me.Col, 1)
                ' The current column receives the same WM_KILLFOCUS and SAM_KillFocus sequence as
                ' the grid, with the target chosen the same way.
                SalWindows.SendMsg(ColumnChildGrid, SalWindows.WM_KILLFOCUS, hwnd, SalMsgParam.Zero, False)
                If SalWindows.GetFocus Is ColumnChildGrid Then
                    If SalManagedForm.NextControlToGetFocus Is Nothing Then
                        SalWindows.SendMsg(ColumnChildGrid, SalWindows.SAM_KillFocus, SalMsgParam.Zero, SalMsgParam.Zero)
                    Else
                        SalWindows.SendMsg(ColumnChildGrid, SalWindows.SAM_KillFocus, SalManagedForm.NextControlToGetFocus, SalMsgParam.Zero)
                    End If
                Else
                    If SalWindows.GetFocus Is Nothing Then
                        SalWindows.SendMsg(ColumnChildGrid, SalWindows.SAM_KillFocus, SalMsgParam.Zero, SalMsgParam.Zero)
                    Else
                        SalWindows.SendMsg(ColumnChildGrid, SalWindows.SAM_KillFocus, SalWindows.GetFocus, SalMsgParam.Zero)
                    End If
                End If
                SalManagedForm.LastControlWithFocus = ColumnChildGrid
                ' Leaving the grid discards the column's undo state.
                ColumnChildGrid.CanUndo = False
            End If
        Catch ex As Exception
            SalTrace.WriteLine("SalChildGrid", "OnLeave", "Exception occurred: " & ex.Message, TraceLevel.Error)
        End Try
    End Sub

    Public Overrides Sub OnMouseDown(ByVal e As Wpf.Emulation.MouseEventArgs)
        Dim RowNum As Integer
        Dim columnChildGrid As SalColumn
        Dim gvCell As GridViewCell
        Dim scrollBarClicked As Boolean
        Try
            MyBase.OnMouseDown(e)

            ' A right press on the selected row's current cell goes to the column window;
            ' elsewhere it goes to a SalTopLevelGrid parent if there is one, or to the grid.
            ' Coordinates are packed into lParam with VisNumberMakeLong.
            If e.Button = Wpf.Emulation.MouseButtons.Right Then
                If Me.Col > 0 Then
                    columnChildGrid = GetColumnWindow(Col, 1)
                    RowNum = RowContaining(e.OriginalSource)

                    ' handle right click menu
                    If (RowNum = Me.SelectedIndex AndAlso Me.CurrentCell IsNot Nothing AndAlso Me.CurrentCell.IsCurrent = True) Then
                        SalWindows.SendMsg(columnChildGrid, SalWindows.WM_RBUTTONDOWN, SalWindows.GetMouseButtonDownMessageWParam(e), SalNumber.VisNumberMakeLong(e.X, e.Y))
                        ' The column's own context menu replaces the grid's only when
                        ' ContextMenuColumnIndex is set (not -1) and equals this column's index.
                        If Not Me.ContextMenuColumnIndex = -1 AndAlso Me.ContextMenuColumnIndex = columnChildGrid.ColumnIndex Then
                            Me.ContextMenu = columnChildGrid.ColumnContextMenu
                        End If

                    Else
                        If TypeOf ParentForm Is SalTopLevelGrid Then
                            SalWindows.SendMsg(ParentForm, SalWindows.WM_RBUTTONDOWN, SalWindows.GetMouseButtonDownMessageWParam(e), SalNumber.VisNumberMakeLong(e.X, e.Y))
                        Else
                            SalWindows.SendMsg(Me, SalWindows.WM_RBUTTONDOWN, SalWindows.GetMouseButtonDownMessageWParam(e), SalNumber.VisNumberMakeLong(e.X, e.Y))
                        End If
                    End If
                Else
                    If TypeOf ParentForm Is SalTopLevelGrid Then
                        SalWindows.SendMsg(ParentForm, SalWindows.WM_RBUTTONDOWN, SalWindows.GetMouseButtonDownMessageWParam(e), SalNumber.VisNumberMakeLong(e.X, e.Y))
                    Else
                        SalWindows.SendMsg(Me, SalWindows.WM_RBUTTONDOWN, SalWindows.GetMouseButtonDownMessageWParam(e), SalNumber.VisNumberMakeLong(e.X, e.Y))
                    End If
                End If

            ElseIf e.Button = Wpf.Emulation.MouseButtons.Left Then
                ' A left press inside a data column always goes to the grid itself; only presses
                ' outside data columns may go to a SalTopLevelGrid parent.
                If (ColContaining(e.Location) > 0) Then
                    columnChildGrid = GetColumnWindow(ColContaining(e.Location), 1)
                    SalWindows.SendMsg(Me, SalWindows.WM_LBUTTONDOWN, SalWindows.GetMouseButtonDownMessageWParam(e), SalNumber.VisNumberMakeLong(e.X, e.Y))
                Else
                    If TypeOf ParentForm Is SalTopLevelGrid Then
                        SalWindows.SendMsg(ParentForm, SalWindows.WM_LBUTTONDOWN, SalWindows.GetMouseButtonDownMessageWParam(e), SalNumber.VisNumberMakeLong(e.X, e.Y))
                    Else
                        SalWindows.SendMsg(Me, SalWindows.WM_LBUTTONDOWN, SalWindows.GetMouseButtonDownMessageWParam(e), SalNumber.VisNumberMakeLong(e.X, e.Y))
                    End If
                End If

                scrollBarClicked = False
                ' A press on a scroll bar, or on anything inside one, never starts auto-drag.
                scrollBarClicked = TypeOf e.OriginalSource Is System.Windows.Controls.Primitives.ScrollBar OrElse Form.HasAncestorOfType(e.OriginalSource, GetType(System.Windows.Controls.Primitives.ScrollBar))

                gvCell = Form.GetAncestorOfType(e.OriginalSource, GetType(GridViewCell))
                ' A press on a popup-edit cell returns before any auto-drag check.
                If gvCell IsNot Nothing AndAlso TypeOf gvCell.Column Is PopupEditColumn Then
                    Return
                End If


                ' Auto-drag starts only on a single click, away from scroll bars, and only when
                ' the grid's SAM_CanAutoStart reply converts to True. OnMouseUp clears the timer
                ' again.
                If Not scrollBarClicked AndAlso e.Clicks = 1 AndAlso SalMsgUtils.ToBool(SalWindows.SendMsg(Me, SalWindows.SAM_CanAutoStart, e.X, e.Y)) Then
                    SalWindows.StartAutoDragTimer(Me)
                End If
            End If

        Catch ex As Exception
            SalTrace.WriteLine("SalChildGrid", "OnMouseDown", "Exception occurred: " & ex.Message, TraceLevel.Error)
        End Try
    End Sub
    Public Overrides Sub OnMouseMove(ByVal e As Wpf.Emulation.MouseEventArgs)
        MyBase.OnMouseMove(e)
        ' The grid always receives WM_MOUSEMOVE, and the column under the pointer receives a copy
        ' with the same coordinates.
        SalWindows.SendMsg(Me, SalWindows.WM_MOUSEMOVE, SalMsgParam.Zero, SalNumber.VisNumberMakeLong(e.X, e.Y))
        Dim columnNum As Integer = ColContaining(e.Location)
        If columnNum > 0 Then
            SalWindows.SendMsg(GetColumnWindow(columnNum, 1), SalWindows.WM_MOUSEMOVE, SalMsgParam.Zero, SalNumber.VisNumberMakeLong(e.X, e.Y))
        End If
    End Sub

    Public Overrides ReadOnly Property HeaderContextMenu() As System.Windows.Controls.ContextMenu
        Get
            ' m_ShowDefaultContextMenu is set in OnMouseUp. With neither flag set, Nothing is
            ' returned and no header menu appears.
            If m_ShowDefaultContextMenu Then
                Return MyBase.HeaderContextMenu
            ElseIf m_HasCustomMenu Then
                Return Me.ContextMenu
            End If
            Return Nothing
        End Get
    End Property

    Public Overrides Sub OnMouseUp(ByVal e As Wpf.Emulation.MouseEventArgs)
        Dim displayDefaultMenuResult As Object
        Try
            MyBase.OnMouseUp(e)
            ' Releasing the button ends any drag that OnMouseDown prepared.
            SalWindows.dragSource = Nothing
            SalWindows.ClearAutoDragTimer()
            ' True only when the release lands on the selected row and the current column;
            ' OnDoubleClick relies on this value.
            m_bActiveCellClicked = (SelectedIndex = RowContaining(e.Location) AndAlso Col = ColContaining(e.Location))
            If (e.Button = Wpf.Emulation.MouseButtons.Right) Then
                ' WM_RBUTTONUP goes to the column only for the active cell of an enabled column
                ' handler; otherwise it goes to the grid.
                If Col > 0 AndAlso m_bActiveCellClicked AndAlso ColumnHandler(Col) IsNot Nothing AndAlso ColumnHandler(Col).Enabled Then
                    SalWindows.SendMsg(GetColumnWindow(Col, 1), SalWindows.WM_RBUTTONUP, 0, SalNumber.VisNumberMakeLong(e.X, e.Y))
                Else
                    SalWindows.SendMsg(Me, SalWindows.WM_RBUTTONUP, 0, SalNumber.VisNumberMakeLong(e.X, e.Y))
                End If

                ' determine if we should display the default context menu.
                displayDefaultMenuResult = SalWindows.SendMsg(Me, SalWindows.SAM_ContextMenu, e.X, e.Y)
                ' The default menu is shown unless SAM_ContextMenu returns a value that converts
                ' to 0. For example, no reply (Nothing) gives True, 1 gives True and 0 gives
                ' False.
                m_ShowDefaultContextMenu = Not (displayDefaultMenuResult IsNot Nothing AndAlso CInt(displayDefaultMenuResult) = 0)
                If Col > 0 Then
                    ' The column is also sent SAM_ContextMenu, but its reply does not affect the
                    ' default-menu decision.
                    SalWindows.SendMsg(GetColumnWindow(Col, 1), SalWindows.SAM_ContextMenu, e.X, e.Y)
                End If
            End If
        Catch ex As Exception
            SalTrace.WriteLine("SalGrid", "OnMouseUp", ex.Message, TraceLevel.Error)
        End Try
    End Sub

    Public Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)
        ' Hovering records this grid as the next focus target, which OnLeave then passes in
        ' SAM_KillFocus.
        SalManagedForm.NextControlToGetFocus = Me
    End Sub

#End Region


#Region "Methods corresponding to Sal System defined events for Sal code to override."
    ''' <summary>
    ''' These empty overridable hooks are named after SAL messages; a derived class supplies the
    ''' behavior, and the versions here do nothing.
    ''' </summary>
    Protected Overridable Sub OnActivate(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnCacheFull(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnCaptionDoubleClick(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnColumnSelectClick(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnCornerClick(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnCornerDoubleClick(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnClicked(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub

#End Region


End Class

End Namespace
