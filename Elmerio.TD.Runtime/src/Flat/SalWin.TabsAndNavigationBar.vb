' Static tab-control and navigation-bar routines that take a generic ISalWindow handle and pass
' each request to the matching instance method on SalTabControl or SalNavigationBar. Each
' forwarding routine runs the same steps. It rejects a null handle, then rejects a handle of the
' wrong runtime type, then uses DirectCast and delegates, passing the other arguments unchanged.
' One routine adds a check on its image argument. Each rejection writes a warning through SalTrace
' under the Static_SalWin category and then returns a failure value that fits the return type:
' False, Nothing, 0 or CStr(False). The routines keep no state of their own, so the control
' classes alone decide how page and pane indexes, titles and windows are interpreted.
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Windows

Namespace Flat
Partial Public NotInheritable Class SalWin

    ''' <summary>
    ''' Renames a tab page by passing the index and new text to SalTabControl.RenamePage, and
    ''' returns that method's Boolean unchanged.
    ''' </summary>
    Public Shared Function SalTabRenamePage(ByVal arg0 As ISalWindow, ByVal arg1 As Long, ByVal arg2 As String) As Boolean
        ' The null test must come before the type test. TypeOf on Nothing evaluates to False, so
        ' without this test a null handle would still be rejected, but it would be logged as a
        ' wrong type instead of a null object.
        If arg0 Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalTabRenamePage", "Object is null", TraceLevel.Warning)
            Return False
        End If

        ' Do we have the right object type?
        If Not TypeOf arg0 Is SalTabControl Then
            ' A handle that is a valid window of another kind, such as a navigation bar, stops
            ' here and never reaches RenamePage.
            SalTrace.WriteLine("Static_SalWin", "SalTabRenamePage", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        ' DirectCast does only a reference cast, and the TypeOf test above has already shown that
        ' this cast is valid.
        Dim result As SalTabControl = DirectCast(arg0, SalTabControl)
        Return result.RenamePage(arg1, arg2)
    End Function

    ''' <summary>
    ''' Navigation-bar counterpart of SalTabRenamePage. The checks are the same, but the handle must
    ''' be a SalNavigationBar and RenamePane does the work.
    ''' </summary>
    Public Shared Function SalNavigationBarRenamePane(ByVal arg0 As ISalWindow, ByVal arg1 As Long, ByVal arg2 As String) As Boolean
        If arg0 Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalNavRenamePane", "Object is null", TraceLevel.Warning)
            Return False
        End If

        ' Do we have the right object type?
        If Not TypeOf arg0 Is SalNavigationBar Then
            SalTrace.WriteLine("Static_SalWin", "SalNavRenamePane", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim result As SalNavigationBar = DirectCast(arg0, SalNavigationBar)
        Return result.RenamePane(arg1, arg2)
    End Function

    ''' <summary>
    ''' Removes a tab page. No bounds check happens here, so SalTabControl.RemovePage decides what
    ''' an out-of-range index does.
    ''' </summary>
    Public Shared Function SalTabRemovePage(ByVal arg0 As ISalWindow, ByVal arg1 As Long) As Boolean
        If arg0 Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalTabRemovePage", "Object is null", TraceLevel.Warning)
            Return False
        End If

        ' Do we have the right object type?
        If Not TypeOf arg0 Is SalTabControl Then
            SalTrace.WriteLine("Static_SalWin", "SalTabRemovePage", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim result As SalTabControl = DirectCast(arg0, SalTabControl)
        Return result.RemovePage(arg1)
    End Function

    ''' <summary>
    ''' Removes a navigation-bar pane through RemovePane after the shared null and type checks.
    ''' </summary>
    Public Shared Function SalNavigationBarRemovePane(ByVal arg0 As ISalWindow, ByVal arg1 As Long) As Boolean
        If arg0 Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalNavRemovePane", "Object is null", TraceLevel.Warning)
            Return False
        End If

        ' Do we have the right object type?
        If Not TypeOf arg0 Is SalNavigationBar Then
            SalTrace.WriteLine("Static_SalWin", "SalNavRemovePane", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim result As SalNavigationBar = DirectCast(arg0, SalNavigationBar)
        Return result.RemovePane(arg1)
    End Function

    ''' <summary>
    ''' Binds the child window arg2 to the tab page at arg1. Only arg0 is checked, so arg2 reaches
    ''' AssociateChild even when it is Nothing.
    ''' </summary>
    Public Shared Function SalTabAssociateChild(ByVal arg0 As ISalWindow, ByVal arg1 As Long, ByVal arg2 As ISalWindow) As Boolean
        If arg0 Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalTabAssociateChild", "Object is null", TraceLevel.Warning)
            Return False
        End If

        ' Do we have the right object type?
        If Not TypeOf arg0 Is SalTabControl Then
            SalTrace.WriteLine("Static_SalWin", "SalTabAssociateChild", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim result As SalTabControl = DirectCast(arg0, SalTabControl)
        Return result.AssociateChild(arg1, arg2)
    End Function

    ''' <summary>
    ''' Unlike the tab version, this association takes two Long values, arg1 and arg2, ahead of the
    ''' child window. All three are passed to AssociateChild in the same order.
    ''' </summary>
    Public Shared Function SalNavigationBarAssociateChild(ByVal arg0 As ISalWindow, ByVal arg1 As Long, ByVal arg2 As Long, ByVal arg3 As ISalWindow) As Boolean
        If arg0 Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalNavAssociateChild", "Object is null", TraceLevel.Warning)
            Return False
        End If

        ' Do we have the right object type?
        If Not TypeOf arg0 Is SalNavigationBar Then
            SalTrace.WriteLine("Static_SalWin", "SalNavAssociateChild", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim result As SalNavigationBar = DirectCast(arg0, SalNavigationBar)
        Return result.AssociateChild(arg1, arg2, arg3)
    End Function

    ''' <summary>
    ''' Reverses SalTabAssociateChild for the given page and child, and returns whatever
    ''' DisassociateChild reports.
    ''' </summary>
    Public Shared Function SalTabDisassociateChild(ByVal arg0 As ISalWindow, ByVal arg1 As Long, ByVal arg2 As ISalWindow) As Boolean
        If arg0 Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalTabDisassociateChild", "Object is null", TraceLevel.Warning)
            Return False
        End If

        ' Do we have the right object type?
        If Not TypeOf arg0 Is SalTabControl Then
            SalTrace.WriteLine("Static_SalWin", "SalTabDisassociateChild", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim result As SalTabControl = DirectCast(arg0, SalTabControl)
        Return result.DisassociateChild(arg1, arg2)
    End Function

    ''' <summary>
    ''' Takes a single Long before the child window, while SalNavigationBarAssociateChild takes two,
    ''' so the association and disassociation calls do not take matching arguments.
    ''' </summary>
    Public Shared Function SalNavigationBarDisassociateChild(ByVal arg0 As ISalWindow, ByVal arg1 As Long, ByVal arg2 As ISalWindow) As Boolean
        If arg0 Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalNavDisassociateChild", "Object is null", TraceLevel.Warning)
            Return False
        End If

        ' Do we have the right object type?
        If Not TypeOf arg0 Is SalNavigationBar Then
            SalTrace.WriteLine("Static_SalWin", "SalNavDisassociateChild", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim result As SalNavigationBar = DirectCast(arg0, SalNavigationBar)
        Return result.DisassociateChild(arg1, arg2)
    End Function

    ''' <summary>
    ''' Selects the tab page at arg1 through SetActivePage and returns its Boolean.
    ''' </summary>
    Public Shared Function SalTabSetActivePage(ByVal arg0 As ISalWindow, ByVal arg1 As Long) As Boolean
        If arg0 Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalTabSetActivePage", "Object is null", TraceLevel.Warning)
            Return False
        End If

        ' Do we have the right object type?
        If Not TypeOf arg0 Is SalTabControl Then
            SalTrace.WriteLine("Static_SalWin", "SalTabSetActivePage", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim result As SalTabControl = DirectCast(arg0, SalTabControl)
        Return result.SetActivePage(arg1)
    End Function

    ''' <summary>
    ''' Sets the tooltip text for the page at pageIndex. The same null and type guards run before
    ''' SetToolTip.
    ''' </summary>
    Public Shared Function SalTabSetToolTip(ByVal arg0 As ISalWindow, ByVal pageIndex As Long, ByVal text As String) As Boolean
        If arg0 Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalTabSetActivePage", "Object is null", TraceLevel.Warning)
            Return False
        End If

        ' Do we have the right object type?
        If Not TypeOf arg0 Is SalTabControl Then
            SalTrace.WriteLine("Static_SalWin", "SalTabSetActivePage", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim result As SalTabControl = DirectCast(arg0, SalTabControl)
        Return result.SetToolTip(pageIndex, text)
    End Function

    ''' <summary>
    ''' Reads a page tooltip into the ByRef text argument, passing pageIndex and maxLength as
    ''' SalDecimal straight to GetToolTip. On either early return, text keeps the value the caller
    ''' passed in, and the result is False converted to SalDecimal.
    ''' </summary>
    Public Shared Function SalTabGetToolTip(ByVal arg0 As ISalWindow, ByVal pageIndex As SalDecimal, ByRef text As String, ByVal maxLength As SalDecimal) As SalDecimal
        If arg0 Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalTabSetActivePage", "Object is null", TraceLevel.Warning)
            Return CType(False, SalDecimal)
        End If

        ' Do we have the right object type?
        If Not TypeOf arg0 Is SalTabControl Then
            SalTrace.WriteLine("Static_SalWin", "SalTabSetActivePage", "Object is not of the correct type", TraceLevel.Warning)
            Return CType(False, SalDecimal)
        End If

        Dim result As SalTabControl = DirectCast(arg0, SalTabControl)
        Return result.GetToolTip(pageIndex, text, maxLength)
    End Function

    ''' <summary>
    ''' Selects a navigation-bar pane through SetActivePane.
    ''' </summary>
    Public Shared Function SalNavigationBarSetActivePane(ByVal arg0 As ISalWindow, ByVal arg1 As Long) As Boolean
        If arg0 Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalNavSetActivePane", "Object is null", TraceLevel.Warning)
            Return False
        End If

        ' Do we have the right object type?
        If Not TypeOf arg0 Is SalNavigationBar Then
            SalTrace.WriteLine("Static_SalWin", "SalNavSetActivePane", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim result As SalNavigationBar = DirectCast(arg0, SalNavigationBar)
        Return result.SetActivePane(arg1)
    End Function

    ''' <summary>
    ''' Enabling and disabling are two separate routines rather than one routine with a flag, and
    ''' each one checks the handle on its own.
    ''' </summary>
    Public Shared Function SalTabEnablePage(ByVal arg0 As ISalWindow, ByVal arg1 As Long) As Boolean
        If arg0 Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalTabEnablePage", "Object is null", TraceLevel.Warning)
            Return False
        End If

        ' Do we have the right object type?
        If Not TypeOf arg0 Is SalTabControl Then
            SalTrace.WriteLine("Static_SalWin", "SalTabEnablePage", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim result As SalTabControl = DirectCast(arg0, SalTabControl)
        Return result.EnablePage(arg1)
    End Function

    ''' <summary>
    ''' Disables the tab page at arg1 through DisablePage; the index is not checked here.
    ''' </summary>
    Public Shared Function SalTabDisablePage(ByVal arg0 As ISalWindow, ByVal arg1 As Long) As Boolean
        If arg0 Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalTabDisablePage", "Object is null", TraceLevel.Warning)
            Return False
        End If

        ' Do we have the right object type?
        If Not TypeOf arg0 Is SalTabControl Then
            SalTrace.WriteLine("Static_SalWin", "SalTabDisablePage", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim result As SalTabControl = DirectCast(arg0, SalTabControl)
        Return result.DisablePage(arg1)
    End Function

    ''' <summary>
    ''' Hides the tab strip. It takes no index, so only the handle is validated.
    ''' </summary>
    Public Shared Function SalTabHideStrip(ByVal arg0 As ISalWindow) As Boolean
        If arg0 Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalTabGetPageTitle", "Object is null", TraceLevel.Warning)
            Return False
        End If

        ' Do we have the right object type?
        If Not TypeOf arg0 Is SalTabControl Then
            SalTrace.WriteLine("Static_SalWin", "SalTabGetPageTitle", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim result As SalTabControl = DirectCast(arg0, SalTabControl)
        Return result.HideStrip()
    End Function

    ''' <summary>
    ''' Inverse of SalTabHideStrip, delegating to ShowStrip.
    ''' </summary>
    Public Shared Function SalTabShowStrip(ByVal arg0 As ISalWindow) As Boolean
        If arg0 Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalTabGetPageTitle", "Object is null", TraceLevel.Warning)
            Return False
        End If

        ' Do we have the right object type?
        If Not TypeOf arg0 Is SalTabControl Then
            SalTrace.WriteLine("Static_SalWin", "SalTabGetPageTitle", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim result As SalTabControl = DirectCast(arg0, SalTabControl)
        Return result.ShowStrip()
    End Function

    ''' <summary>
    ''' Puts newWindow on the page at index page and returns the ISalWindow that AttachWindow gives
    ''' back. A rejected handle returns Nothing rather than False, so callers must test for Nothing.
    ''' </summary>
    Public Shared Function SalTabAttachWindow(ByVal arg0 As ISalWindow, ByVal page As Long, ByVal newWindow As ISalWindow) As ISalWindow
        If arg0 Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalTabGetPageTitle", "Object is null", TraceLevel.Warning)
            Return Nothing
        End If

        ' Do we have the right object type?
        If Not TypeOf arg0 Is SalTabControl Then
            SalTrace.WriteLine("Static_SalWin", "SalTabGetPageTitle", "Object is not of the correct type", TraceLevel.Warning)
            Return Nothing
        End If

        Dim result As SalTabControl = DirectCast(arg0, SalTabControl)
        Return result.AttachWindow(page, newWindow)
    End Function

    ''' <summary>
    ''' Detaches the window from a page. The value from DetachWindow is converted to ISalWindow with
    ''' CType before it is returned, and a rejected handle yields Nothing.
    ''' </summary>
    Public Shared Function SalTabDetachWindow(ByVal arg0 As ISalWindow, ByVal page As Long) As ISalWindow
        If arg0 Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalTabGetPageTitle", "Object is null", TraceLevel.Warning)
            Return Nothing
        End If

        ' Do we have the right object type?
        If Not TypeOf arg0 Is SalTabControl Then
            SalTrace.WriteLine("Static_SalWin", "SalTabGetPageTitle", "Object is not of the correct type", TraceLevel.Warning)
            Return Nothing
        End If

        Dim result As SalTabControl = DirectCast(arg0, SalTabControl)
        Return CType(result.DetachWindow(page), ISalWindow)
    End Function

    ''' <summary>
    ''' Looks up the window shown on a page without changing anything, and returns Nothing for a
    ''' rejected handle.
    ''' </summary>
    Public Shared Function SalTabGetPageWindow(ByVal arg0 As ISalWindow, ByVal page As Long) As ISalWindow
        If arg0 Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalTabGetPageTitle", "Object is null", TraceLevel.Warning)
            Return Nothing
        End If

        ' Do we have the right object type?
        If Not TypeOf arg0 Is SalTabControl Then
            SalTrace.WriteLine("Static_SalWin", "SalTabGetPageTitle", "Object is not of the correct type", TraceLevel.Warning)
            Return Nothing
        End If

        Dim result As SalTabControl = DirectCast(arg0, SalTabControl)
        Return result.GetPageWindow(page)
    End Function

    ''' <summary>
    ''' Returns the page title from GetPageTitle. A rejected handle returns CStr(False), which is
    ''' the text "False" rather than an empty string.
    ''' </summary>
    Public Shared Function SalTabGetPageTitle(ByVal arg0 As ISalWindow, ByVal arg1 As Long) As String
        If arg0 Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalTabGetPageTitle", "Object is null", TraceLevel.Warning)
            Return CStr(False)
        End If

        ' Do we have the right object type?
        If Not TypeOf arg0 Is SalTabControl Then
            SalTrace.WriteLine("Static_SalWin", "SalTabGetPageTitle", "Object is not of the correct type", TraceLevel.Warning)
            Return CStr(False)
        End If

        Dim result As SalTabControl = DirectCast(arg0, SalTabControl)
        Return result.GetPageTitle(arg1)
    End Function

    ''' <summary>
    ''' Works like SalTabGetPageTitle but returns the page name, again with CStr(False) as the
    ''' failure value.
    ''' </summary>
    Public Shared Function SalTabGetPageName(ByVal arg0 As ISalWindow, ByVal arg1 As Long) As String
        If arg0 Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalTabGetPageName", "Object is null", TraceLevel.Warning)
            Return CStr(False)
        End If

        ' Do we have the right object type?
        If Not TypeOf arg0 Is SalTabControl Then
            SalTrace.WriteLine("Static_SalWin", "SalTabGetPageName", "Object is not of the correct type", TraceLevel.Warning)
            Return CStr(False)
        End If

        Dim result As SalTabControl = DirectCast(arg0, SalTabControl)
        Return result.GetPageName(arg1)
    End Function

    ''' <summary>
    ''' Sets a page title. The failure paths return Nothing, which Visual Basic converts to False
    ''' for a Boolean result, so callers see the same value as from the other setters.
    ''' </summary>
    Public Shared Function SalTabSetPageTitle(ByVal arg0 As ISalWindow, ByVal arg1 As Long, ByVal title As String) As Boolean
        If arg0 Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalTabGetPageTitle", "Object is null", TraceLevel.Warning)
            Return Nothing
        End If

        ' Do we have the right object type?
        If Not TypeOf arg0 Is SalTabControl Then
            SalTrace.WriteLine("Static_SalWin", "SalTabGetPageTitle", "Object is not of the correct type", TraceLevel.Warning)
            Return Nothing
        End If

        Dim result As SalTabControl = DirectCast(arg0, SalTabControl)
        Return result.SetPageTitle(arg1, title)
    End Function

    ''' <summary>
    ''' Sets a page icon from a file name. Only the handle is checked here, so any problem with the
    ''' file comes from SetPageIcon.
    ''' </summary>
    Public Shared Function SalTabSetPageIcon(ByVal arg0 As ISalWindow, ByVal arg1 As Long, ByVal fileName As String) As Boolean
        If arg0 Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalTabSetPageIcon", "Object is null", TraceLevel.Warning)
            Return Nothing
        End If

        ' Do we have the right object type?
        If Not TypeOf arg0 Is SalTabControl Then
            SalTrace.WriteLine("Static_SalWin", "SalTabSetPageIcon", "Object is not of the correct type", TraceLevel.Warning)
            Return Nothing
        End If

        Dim result As SalTabControl = DirectCast(arg0, SalTabControl)
        Return result.SetPageIcon(arg1, fileName)
    End Function

    ''' <summary>
    ''' Reads a pane title into the ByRef title argument. On the early returns title keeps its
    ''' incoming value, so check the Boolean result before using it.
    ''' </summary>
    Public Shared Function SalNavigationBarGetPaneTitle(ByVal arg0 As ISalWindow, ByVal arg1 As Long, ByRef title As String) As Boolean
        If arg0 Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalNavGetPaneTitle", "Object is null", TraceLevel.Warning)
            Return False
        End If

        ' Do we have the right object type?
        If Not TypeOf arg0 Is SalNavigationBar Then
            SalTrace.WriteLine("Static_SalWin", "SalNavGetPaneTitle", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim result As SalNavigationBar = DirectCast(arg0, SalNavigationBar)
        Return result.GetPaneTitle(arg1, title)
    End Function

    ''' <summary>
    ''' Writes a pane title through SetPaneTitle after the shared handle checks.
    ''' </summary>
    Public Shared Function SalNavigationBarSetPaneTitle(ByVal arg0 As ISalWindow, ByVal arg1 As Long, ByVal title As String) As Boolean
        If arg0 Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalNavSetPaneTitle", "Object is null", TraceLevel.Warning)
            Return False
        End If

        ' Do we have the right object type?
        If Not TypeOf arg0 Is SalNavigationBar Then
            SalTrace.WriteLine("Static_SalWin", "SalNavSetPaneTitle", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim result As SalNavigationBar = DirectCast(arg0, SalNavigationBar)
        Return result.SetPaneTitle(arg1, title)
    End Function

    ''' <summary>
    ''' Fetches a pane icon as bytes into the ByRef image array. format and bExpand go to
    ''' GetPaneIcon unchanged, and that method defines what they mean.
    ''' </summary>
    Public Shared Function SalNavigationBarGetPaneIcon(ByVal arg0 As ISalWindow, ByVal arg1 As Long, ByRef image As Byte(), ByVal format As Long, ByVal bExpand As Boolean) As Boolean
        If arg0 Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalNavGetPaneIcon", "Object is null", TraceLevel.Warning)
            Return False
        End If

        ' Do we have the right object type?
        If Not TypeOf arg0 Is SalNavigationBar Then
            SalTrace.WriteLine("Static_SalWin", "SalNavGetPaneIcon", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim result As SalNavigationBar = DirectCast(arg0, SalNavigationBar)
        Return result.GetPaneIcon(arg1, image, format, bExpand)
    End Function

    ''' <summary>
    ''' Sets a pane icon from a byte array. image, format and bExpand go unchanged to SetPaneIcon.
    ''' </summary>
    Public Shared Function SalNavigationBarSetPaneIcon(ByVal arg0 As ISalWindow, ByVal arg1 As Long, ByVal image As Byte(), ByVal format As Long, ByVal bExpand As Boolean) As Boolean
        If arg0 Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalNavSetPaneIcon", "Object is null", TraceLevel.Warning)
            Return False
        End If

        ' Do we have the right object type?
        If Not TypeOf arg0 Is SalNavigationBar Then
            SalTrace.WriteLine("Static_SalWin", "SalNavSetPaneIcon", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        Dim result As SalNavigationBar = DirectCast(arg0, SalNavigationBar)
        Return result.SetPaneIcon(arg1, image, format, bExpand)
    End Function

    ''' <summary>
    ''' Variant that takes an in-memory image typed as Object. It adds a third guard so that only a
    ''' System.Drawing.Image reaches the control.
    ''' </summary>
    Public Shared Function SalNavigationBarSetPaneIconFromResource(ByVal arg0 As ISalWindow, ByVal arg1 As Long, ByVal img As Object, ByVal bExpand As Boolean) As Boolean
        If arg0 Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalNavSetPaneIcon", "Object is null", TraceLevel.Warning)
            Return False
        End If

        ' Do we have the right object type?
        If Not TypeOf arg0 Is SalNavigationBar Then
            SalTrace.WriteLine("Static_SalWin", "SalNavSetPaneIcon", "Object is not of the correct type", TraceLevel.Warning)
            Return False
        End If

        ' Check the argument type.
        If Not TypeOf img Is System.Drawing.Image Then
            ' TypeOf on Nothing is False, so this check rejects a null img as well as a value of
            ' some other type, such as a byte array.
            SalTrace.WriteLine("Static_SalWin", "SalNavSetPaneIcon", "Image is not valid", TraceLevel.Warning)
            Return False
        End If

        Dim result As SalNavigationBar = DirectCast(arg0, SalNavigationBar)
        ' The TypeOf test above ensures that this CType is only a reference conversion to Image.
        Return result.SetPaneIconFromResource(arg1, CType(img, System.Drawing.Image), bExpand)
    End Function

    ''' <summary>
    ''' Finds a tab page index from the text arg1. A rejected handle returns 0, so callers cannot
    ''' tell that case apart from a lookup that GetPageIndex answers with 0.
    ''' </summary>
    Public Shared Function SalTabGetPageIndex(ByVal arg0 As ISalWindow, ByVal arg1 As String) As Long
        If arg0 Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalTabGetPageIndex", "Object is null", TraceLevel.Warning)
            Return 0
        End If

        ' Do we have the right object type?
        If Not TypeOf arg0 Is SalTabControl Then
            SalTrace.WriteLine("Static_SalWin", "SalTabGetPageIndex", "Object is not of the correct type", TraceLevel.Warning)
            Return 0
        End If

        Dim result As SalTabControl = DirectCast(arg0, SalTabControl)
        Return result.GetPageIndex(arg1)
    End Function

    ''' <summary>
    ''' Looks up a pane by its text by calling GetPageIndex on the SalNavigationBar. It uses the
    ''' same failure value of 0 as SalTabGetPageIndex.
    ''' </summary>
    Public Shared Function SalNavigationBarGetPaneIndex(ByVal arg0 As ISalWindow, ByVal arg1 As String) As Long
        If arg0 Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalNavGetPaneIndex", "Object is null", TraceLevel.Warning)
            Return 0
        End If

        ' Do we have the right object type?
        If Not TypeOf arg0 Is SalNavigationBar Then
            SalTrace.WriteLine("Static_SalWin", "SalNavGetPaneIndex", "Object is not of the correct type", TraceLevel.Warning)
            Return 0
        End If

        Dim result As SalNavigationBar = DirectCast(arg0, SalNavigationBar)
        Return result.GetPageIndex(arg1)
    End Function

    ''' <summary>
    ''' Returns the active tab index from GetActivePage, or 0 when the handle is rejected.
    ''' </summary>
    Public Shared Function SalTabGetActivePage(ByVal arg0 As ISalWindow) As Long
        If arg0 Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalTabGetActivePage", "Object is null", TraceLevel.Warning)
            Return 0
        End If

        ' Do we have the right object type?
        If Not TypeOf arg0 Is SalTabControl Then
            SalTrace.WriteLine("Static_SalWin", "SalTabGetActivePage", "Object is not of the correct type", TraceLevel.Warning)
            Return 0
        End If

        Dim result As SalTabControl = DirectCast(arg0, SalTabControl)
        Return result.GetActivePage()
    End Function

    ''' <summary>
    ''' Navigation-bar counterpart that returns GetActivePane, or 0 for a rejected handle.
    ''' </summary>
    Public Shared Function SalNavigationBarGetActivePane(ByVal arg0 As ISalWindow) As Long
        If arg0 Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalNavGetActivePane", "Object is null", TraceLevel.Warning)
            Return 0
        End If

        ' Do we have the right object type?
        If Not TypeOf arg0 Is SalNavigationBar Then
            SalTrace.WriteLine("Static_SalWin", "SalNavGetActivePane", "Object is not of the correct type", TraceLevel.Warning)
            Return 0
        End If

        Dim result As SalNavigationBar = DirectCast(arg0, SalNavigationBar)
        Return result.GetActivePane()
    End Function

    Public Shared Function SalSetActiveRibbonPage(ByVal arg0 As ISalWindow, ByVal arg1 As Long) As Boolean
        Dim result As Boolean
        ' A null handle is traced as a warning under the same Static_SalWin category that the
        ' other routines use.
        If arg0 Is Nothing Then
            SalTrace.WriteLine("Static_SalWin", "SalSetActiveRibbonPage", "Object is null", TraceLevel.Warning)
            result = False
        End If
        Return result
    End Function

End Class
End Namespace
