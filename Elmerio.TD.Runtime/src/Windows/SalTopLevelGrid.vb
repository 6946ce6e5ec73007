Namespace Windows

''' <summary>
''' A top-level table window of the program: a form holding one child grid, whose columns the
''' compiled window sets through NumColumns and ColumnHandlers.
''' </summary>
Public Class SalTopLevelGrid
    Inherits SalManagedForm
    Implements Elmerio.TD.Runtime.Wpf.Emulation.ITopLevelGrid

    ''' <summary>
    ''' The message events of a form, one per SAL message (the compiled form's handlers attach to
    ''' them), and UserEvent for the program's own messages. They stand in each form class, where the
    ''' compiled program's handlers name their delegate types (SalForm/CreateEventHandler...).
    ''' </summary>
    Public Event Activate(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' Each event declared with a parameter list makes VB generate a nested delegate type named
    ''' after it. For example, Create gives SalTopLevelGrid.CreateEventHandler, which is the type a
    ''' handler for this form is built on. Unlike the data field's events, these carry no Shadows
    ''' modifier.
    ''' </summary>
    Public Event AnyEdit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event AppExit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event AppStartup(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event CaptionDoubleClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event Clicked(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event CloseForm(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event Create(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event CreateComplete(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event ColumnSelectClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event ContextMenuClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event CornerClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event CornerDoubleClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event CountRows(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event Destroy(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event Dock(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event DockChange(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event DockResize(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event DockResizeNotify(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event DoubleClicked(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event DragDropped(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event DragEnter(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event DroppingDown(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event DropFiles(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event EndCellTab(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event FieldEdit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event FetchDone(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event FetchRow(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event FetchRowDone(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event Help(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event KillFocus(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event Print(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event ReportStart(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event ReportFetchInit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event ReportFetchNext(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event ReportFinish(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event ReportNotify(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event RowHeaderClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event RowHeaderDoubleClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event RowValidate(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event RowSetContext(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event ScrollBar(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event SetFocus(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event SqlError(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event Timer(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event Validate(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event CustControlCmd(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event DragCanAutoStart(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event DragStart(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event DragEnd(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event DragNotify(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event DragExit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event DragMove(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event TabChange(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event RTFFileModified(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event RTFFileExists(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event NavResize(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event ItemExpanded(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event ItemCollapsed(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event NavGroupExpanded(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event NavGroupCollapsed(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event NavChange(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event XMLRowDone(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event WPFEvent(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event NetException(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Event UserEvent(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' Raised as the menu bar opens and by DrawMenuBar: the form's handler sets the Enabled and
    ''' Checked of its menu bar's menus anew.
    ''' </summary>
    Public Event RedrawMenuBar()

    ''' <summary>
    ''' The field initializer runs before the constructor body, so the grid already exists when New
    ''' adds it. Because the field is ReadOnly, the form holds the same child grid for its whole
    ''' life.
    ''' </summary>
    Private ReadOnly m_Grid As New SalChildGrid()

    ''' <summary>
    ''' The grid is added to the form in the constructor, so it is a child of the form before any
    ''' column settings reach it.
    ''' </summary>
    Public Sub New()
        ' Adding the grid to Controls makes it a child control of this form. The column setters
        ' below forward to this same instance.
        Me.Controls.Add(m_Grid)
    End Sub

    ''' <summary>
    ''' Each read returns the one instance created with the form. Callers use it for the grid
    ''' members that this class does not forward.
    ''' </summary>
    Public ReadOnly Property TopLevelGrid() As SalChildGrid
        Get
            Return m_Grid
        End Get
    End Property

    ''' <summary>
    ''' This property is write-only, and the form keeps no copy of the value. The column count lives
    ''' only in m_Grid, and TopLevelGrid is the way to reach the grid for anything further.
    ''' </summary>
    Public WriteOnly Property NumColumns() As Long
        Set(ByVal value As Long)
            ' The value is passed straight through, so whatever range or validation rules apply
            ' are the grid's own.
            m_Grid.NumColumns = value
        End Set
    End Property

    ''' <summary>
    ''' This property is write-only and forwards to the grid, like NumColumns. This setter itself
    ''' makes no copy of the array and passes the reference on as it is.
    ''' </summary>
    Public WriteOnly Property ColumnHandlers() As SalColumn()
        Set(ByVal value As SalColumn())
            m_Grid.ColumnHandlers = value
        End Set
    End Property

    ''' <summary>
    ''' The form reports itself as a table window rather than as a plain form. Code that branches on
    ''' ControlType therefore treats the whole top-level window as a grid window, although the rows
    ''' and columns live in the child grid.
    ''' </summary>
    Public Overrides ReadOnly Property ControlType() As Long
        Get
            Return SalWindows.TYPE_TableWindow
        End Get
    End Property
End Class

End Namespace
