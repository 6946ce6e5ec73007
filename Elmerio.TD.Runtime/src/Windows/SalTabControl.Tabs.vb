Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows
Partial Public Class SalTabControl

    ' The tabs are SalTabPage items. A tab has a name (its item name) and a label (its header).
    ' Windows of the form can be associated with a tab: they are shown while that tab is on top.

    Private ReadOnly m_Associated As New Dictionary(Of SalTabPage, List(Of ISalWindow))
    ''' <summary>
    ''' The first map (above) holds each tab's associated windows, and this map holds the window
    ''' that AttachWindow put on each tab. Both are keyed by the page object rather than its index,
    ''' so an entry stays with its page when pages are inserted or removed before it. RemovePage and
    ''' ClearTabs drop the entries of the pages they remove.
    ''' </summary>
    Private ReadOnly m_Attached As New Dictionary(Of SalTabPage, ISalWindow)

    ''' <summary>
    ''' Only items that are SalTabPage are returned, so this list can be shorter than PageCount or
    ''' GetCount, which count every item.
    ''' </summary>
    Public Function TabPages() As List(Of SalTabPage)
        Return Me.Items.OfType(Of SalTabPage)().ToList()
    End Function

    ''' <summary>
    ''' Every method that takes an index goes through this lookup. It returns Nothing for a negative
    ''' index, for an index at or past the count, or for an item that is not a SalTabPage. Callers
    ''' can therefore return False, an empty string or Nothing instead of throwing. The Long index
    ''' is narrowed with CInt only after the range check.
    ''' </summary>
    Private Function Page(ByVal index As Long) As SalTabPage
        If index < 0 OrElse index >= Me.Items.Count Then Return Nothing
        Return TryCast(Me.Items(CInt(index)), SalTabPage)
    End Function

    ''' <summary>
    ''' Counts all items, including any that are not SalTabPage, as GetCount does.
    ''' </summary>
    Public ReadOnly Property PageCount() As Integer
        Get
            Return Me.Items.Count
        End Get
    End Property

    Public Function GetCount() As Long
        Return Me.Items.Count
    End Function

    ''' <summary>
    ''' Inserts a page at index (appends at the count); a page gets a name from its index. False
    ''' for an index past the count.
    ''' </summary>
    Public Function AddPageEx(ByVal index As Long, ByVal name As String, ByVal imageFile As String, ByVal toolTip As String) As Boolean
        ' An index equal to the count appends the page. With 3 items, index 3 adds a fourth page,
        ' while index 4 or -1 returns False and adds nothing.
        If index < 0 OrElse index > Me.Items.Count Then Return False
        Dim newPage As New SalTabPage()
        ' With no name given, the name comes from the insertion index. For example, index 2 gives
        ' "TabPage2". No check is made against existing names, so two pages can share a name, and
        ' FindName then finds the first. The label starts as a copy of the name.
        newPage.Name = If(String.IsNullOrEmpty(name), "TabPage" & index, name)
        newPage.Text = newPage.Name
        Me.Items.Insert(CInt(index), newPage)
        ' The icon and tooltip are set only after the insert because both methods find the page by
        ' index through Page. Their results are ignored: a missing image file still leaves the
        ' page added and the call returns True.
        If Not String.IsNullOrEmpty(imageFile) Then SetPageIcon(index, imageFile)
        If Not String.IsNullOrEmpty(toolTip) Then SetToolTip(index, toolTip)
        Return True
    End Function

    Public Function AddPage(ByVal index As Long, ByVal name As String) As Boolean
        Return AddPageEx(index, name, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Appends a tab; its index.
    ''' </summary>
    Public Function AddTab(ByVal bRedraw As Boolean) As Long
        ' The count is read before the insert, so it is the index the appended page receives.
        Dim index As Long = Me.Items.Count
        AddPage(index, Nothing)
        Return index
    End Function

    Public Function RemovePage(ByVal index As Long) As Boolean
        Dim p As SalTabPage = Page(index)
        If p Is Nothing Then Return False
        ' The page's map entries are dropped before the page leaves Items. Windows that were
        ' associated with it keep whatever Visible state they had last.
        m_Associated.Remove(p)
        m_Attached.Remove(p)
        Me.Items.Remove(p)
        Return True
    End Function

    Public Function DeleteTab(ByVal index As Long, ByVal bRedraw As Boolean) As Boolean
        Return RemovePage(index)
    End Function

    Public Function ClearTabs(ByVal bRedraw As Boolean) As Boolean
        ' Both maps are emptied together with the items, so no entry outlives its page.
        m_Associated.Clear()
        m_Attached.Clear()
        Me.Items.Clear()
        Return True
    End Function

    Public Function GetActivePage() As Long
        Return Me.SelectedIndex
    End Function

    Public Function GetTop() As Long
        Return Me.SelectedIndex
    End Function

    ''' <summary>
    ''' Brings the page to the top; the windows associated with the other tabs are hidden and its
    ''' own shown.
    ''' </summary>
    Public Function SetActivePage(ByVal index As Long) As Boolean
        ' The index is checked first, so a bad index changes neither the selection nor any window.
        ' Then every associated window is shown if its tab is the one now on top and hidden
        ' otherwise. Windows associated with no tab are not touched.
        If Page(index) Is Nothing Then Return False
        Me.SelectedIndex = CInt(index)
        For Each entry As KeyValuePair(Of SalTabPage, List(Of ISalWindow)) In m_Associated
            Dim onTop As Boolean = entry.Key Is Me.Items(CInt(index))
            For Each win As ISalWindow In entry.Value
                win.Visible = onTop
            Next
        Next
        Return True
    End Function

    Public Function BringToTop(ByVal index As Long, ByVal bRedraw As Boolean) As Boolean
        Return SetActivePage(index)
    End Function

    Public Function TabsNext() As Long
        If Me.Items.Count = 0 Then Return -1
        ' The index wraps around: with 3 items and tab 2 on top, (2 + 1) Mod 3 = 0. The result is
        ' read back from SelectedIndex, so if SetActivePage refuses the index, the unchanged
        ' selection is returned.
        SetActivePage((Me.SelectedIndex + 1) Mod Me.Items.Count)
        Return Me.SelectedIndex
    End Function

    Public Function TabsPrev() As Long
        If Me.Items.Count = 0 Then Return -1
        ' The count is added before Mod so the value cannot go negative, because VB's Mod keeps
        ' the sign of the left operand. With 3 items and tab 0 on top, (0 - 1 + 3) Mod 3 = 2.
        SetActivePage((Me.SelectedIndex - 1 + Me.Items.Count) Mod Me.Items.Count)
        Return Me.SelectedIndex
    End Function

    Public Function GetPageIndex(ByVal name As String) As Long
        Return FindName(name)
    End Function

    ''' <summary>
    ''' The comparison is ordinal and ignores case, so "tabpage1" finds "TabPage1". The first match
    ''' wins and -1 means none was found. Non-page items are skipped, but i still counts them, so
    ''' the result is the same index that Page accepts.
    ''' </summary>
    Public Function FindName(ByVal name As String) As Long
        For i As Integer = 0 To Me.Items.Count - 1
            Dim p As SalTabPage = Page(i)
            If p IsNot Nothing AndAlso String.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase) Then Return i
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Works like FindName, but compares the label (Text) instead of the name.
    ''' </summary>
    Public Function FindLabel(ByVal label As String) As Long
        For i As Integer = 0 To Me.Items.Count - 1
            Dim p As SalTabPage = Page(i)
            If p IsNot Nothing AndAlso String.Equals(p.Text, label, StringComparison.OrdinalIgnoreCase) Then Return i
        Next
        Return -1
    End Function

    Public Function GetPageName(ByVal index As Long) As String
        Dim p As SalTabPage = Page(index)
        If p Is Nothing Then Return String.Empty
        Return p.Name
    End Function

    ''' <summary>
    ''' The name is cut to maxLength characters: "TabPage12" with maxLength 5 gives "TabPa". When
    ''' there is no page at the index, the ByRef argument keeps its old value and False is returned.
    ''' </summary>
    Public Function GetName(ByVal index As Long, ByRef name As String, ByVal maxLength As Long) As Boolean
        Dim p As SalTabPage = Page(index)
        If p Is Nothing Then Return False
        name = Strings.Left(p.Name, CInt(maxLength))
        Return True
    End Function

    Public Function SetName(ByVal index As Long, ByVal name As String) As Boolean
        Dim p As SalTabPage = Page(index)
        If p Is Nothing Then Return False
        ' Only the name changes, and no uniqueness check is made. The label keeps its current
        ' text.
        p.Name = name
        Return True
    End Function

    Public Function GetPageTitle(ByVal index As Long) As String
        Dim p As SalTabPage = Page(index)
        If p Is Nothing Then Return String.Empty
        Return p.Text
    End Function

    Public Function GetLabel(ByVal index As Long, ByRef label As String, ByVal maxLength As Long) As Boolean
        Dim p As SalTabPage = Page(index)
        If p Is Nothing Then Return False
        ' The label is cut the same way as in GetName, and the ByRef argument is left alone when
        ' the page is missing.
        label = Strings.Left(p.Text, CInt(maxLength))
        Return True
    End Function

    Public Function SetPageTitle(ByVal index As Long, ByVal title As String) As Boolean
        Dim p As SalTabPage = Page(index)
        If p Is Nothing Then Return False
        ' SetLabel and RenamePage both end up here. Only Text is assigned.
        p.Text = title
        Return True
    End Function

    Public Function SetLabel(ByVal index As Long, ByVal label As String, ByVal bRedraw As Boolean) As Boolean
        Return SetPageTitle(index, label)
    End Function

    Public Function RenamePage(ByVal index As Long, ByVal title As String) As Boolean
        Return SetPageTitle(index, title)
    End Function

    ''' <summary>
    ''' Shows the image of the file beside the page's title.
    ''' </summary>
    Public Function SetPageIcon(ByVal index As Long, ByVal fileName As String) As Boolean
        Dim p As SalTabPage = Page(index)
        ' When the file is missing, the method returns False before touching the header.
        If p Is Nothing OrElse Not System.IO.File.Exists(fileName) Then Return False
        Dim icon As New System.Windows.Controls.Image()
        ' The path is made absolute first because a Uri built from a plain string must be
        ' absolute. A relative file name is therefore resolved against the current directory.
        icon.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri(System.IO.Path.GetFullPath(fileName)))
        ' Only the height is fixed, at 16, which keeps the icon at the size of a line of tab text.
        icon.Height = 16
        Dim header As New System.Windows.Controls.StackPanel()
        header.Orientation = System.Windows.Controls.Orientation.Horizontal
        header.Children.Add(icon)
        ' This TextBlock gets a copy of the label as it is at this moment. A header built here
        ' does not follow later changes to p.Text.
        header.Children.Add(New System.Windows.Controls.TextBlock() With {.Text = p.Text})
        p.Header = header
        Return True
    End Function

    Public Function SetToolTip(ByVal index As Long, ByVal text As String) As Boolean
        Dim p As SalTabPage = Page(index)
        If p Is Nothing Then Return False
        p.ToolTip = text
        Return True
    End Function

    ''' <summary>
    ''' The tooltip of the page cut to maxLength; its length.
    ''' </summary>
    Public Function GetToolTip(ByVal index As Long, ByRef text As String, ByVal maxLength As Long) As Long
        Dim p As SalTabPage = Page(index)
        ' A missing page or a page with no tooltip yields an empty string, so the returned length
        ' is 0. Otherwise the tooltip is cut like a name: "Save file" with maxLength 4 gives
        ' "Save" and returns 4.
        text = If(p Is Nothing OrElse p.ToolTip Is Nothing, String.Empty, Strings.Left(CStr(p.ToolTip), CInt(maxLength)))
        Return text.Length
    End Function

    Public Function IsEnabled(ByVal index As Long) As Boolean
        Dim p As SalTabPage = Page(index)
        ' A missing page counts as disabled.
        Return p IsNot Nothing AndAlso p.IsEnabled
    End Function

    Public Function EnableTab(ByVal index As Long, ByVal bEnable As Boolean) As Boolean
        Dim p As SalTabPage = Page(index)
        If p Is Nothing Then Return False
        p.IsEnabled = bEnable
        Return True
    End Function

    Public Function EnablePage(ByVal index As Long) As Boolean
        Return EnableTab(index, True)
    End Function

    Public Function DisablePage(ByVal index As Long) As Boolean
        Return EnableTab(index, False)
    End Function

    Public Function HidePage(ByVal index As Long) As Boolean
        Dim p As SalTabPage = Page(index)
        If p Is Nothing Then Return False
        ' Collapsed hides the tab without removing it from Items, so the indexes of the other
        ' pages do not shift.
        p.Visibility = Visibility.Collapsed
        Return True
    End Function

    Public Function ShowPage(ByVal index As Long) As Boolean
        Dim p As SalTabPage = Page(index)
        If p Is Nothing Then Return False
        p.Visibility = Visibility.Visible
        Return True
    End Function

    ''' <summary>
    ''' The strip of tabs is hidden while the pages stay; ShowStrip brings it back.
    ''' </summary>
    Public Function HideStrip() As Boolean
        For Each item As Object In Me.Items
            Dim p As SalTabPage = TryCast(item, SalTabPage)
            ' Each existing page's height is set to 0. Pages added after this call keep their
            ' normal height.
            If p IsNot Nothing Then p.Height = 0
        Next
        Return True
    End Function

    Public Function ShowStrip() As Boolean
        For Each item As Object In Me.Items
            Dim p As SalTabPage = TryCast(item, SalTabPage)
            ' The local value is cleared rather than set to a number, so each page returns to the
            ' height it gets from its style or default.
            If p IsNot Nothing Then p.ClearValue(FrameworkElement.HeightProperty)
        Next
        Return True
    End Function

    ''' <summary>
    ''' Ties a window of the form to a tab: it is shown only while that tab is on top.
    ''' </summary>
    Public Function AssociateChild(ByVal index As Long, ByVal window As ISalWindow) As Boolean
        Dim p As SalTabPage = Page(index)
        ' Null windows and bad indexes are refused. The window's list is created the first time
        ' the tab gets a window.
        If p Is Nothing OrElse window Is Nothing Then Return False
        If Not m_Associated.ContainsKey(p) Then m_Associated(p) = New List(Of ISalWindow)
        ' Associating the same window twice keeps a single entry.
        If Not m_Associated(p).Contains(window) Then m_Associated(p).Add(window)
        ' The window's visibility is set at once to match whether its tab is on top. It is thus
        ' already in the state that SetActivePage would give it.
        window.Visible = (Me.SelectedItem Is p)
        Return True
    End Function

    Public Function DisassociateChild(ByVal index As Long, ByVal window As ISalWindow) As Boolean
        Dim p As SalTabPage = Page(index)
        If p Is Nothing OrElse Not m_Associated.ContainsKey(p) Then Return False
        ' Returns False when the window was not in the tab's list. The window keeps its current
        ' visibility.
        Return m_Associated(p).Remove(window)
    End Function

    Public Function IsAssociatedWithTab(ByVal index As Long, ByVal window As ISalWindow) As Boolean
        Dim p As SalTabPage = Page(index)
        Return p IsNot Nothing AndAlso m_Associated.ContainsKey(p) AndAlso m_Associated(p).Contains(window)
    End Function

    Public Function SendMsgToAssociated(ByVal index As Long, ByVal msg As Long, ByVal wParam As Long, ByVal lParam As Long) As Boolean
        Dim p As SalTabPage = Page(index)
        If p Is Nothing OrElse Not m_Associated.ContainsKey(p) Then Return False
        ' Windows that are not IMessageable are skipped. The method returns True even when the
        ' list is empty.
        For Each win As ISalWindow In m_Associated(p)
            Dim target As IMessageable = TryCast(win, IMessageable)
            If target IsNot Nothing Then SalWindows.SendMsg(target, msg, wParam, lParam)
        Next
        Return True
    End Function

    Public Function ShowWindow(ByVal window As ISalWindow) As Boolean
        If window Is Nothing Then Return False
        window.Visible = True
        Return True
    End Function

    Public Function HideWindow(ByVal window As ISalWindow) As Boolean
        If window Is Nothing Then Return False
        window.Visible = False
        Return True
    End Function

    Public Function ShowWindowAndLabel(ByVal window As ISalWindow) As Boolean
        ' Controls are shown together with their label. Other windows only have Visible set.
        Dim control As ISalControl = TryCast(window, ISalControl)
        If control IsNot Nothing Then Return control.ShowControlAndLabel()
        Return ShowWindow(window)
    End Function

    Public Function HideWindowAndLabel(ByVal window As ISalWindow) As Boolean
        Dim control As ISalControl = TryCast(window, ISalControl)
        If control IsNot Nothing Then Return control.HideControlAndLabel()
        Return HideWindow(window)
    End Function

    ''' <summary>
    ''' Puts a window (a form) on the page in place of its content; the window it replaces.
    ''' </summary>
    Public Function AttachWindow(ByVal index As Long, ByVal window As ISalWindow) As ISalWindow
        Dim p As SalTabPage = Page(index)
        If p Is Nothing Then Return Nothing
        ' The old window is detached first, which clears the page content before the new window is
        ' stored and shown. A Nothing window is stored as it is, so GetPageWindow then returns
        ' Nothing for this page.
        Dim previous As ISalWindow = DetachWindow(index)
        m_Attached(p) = window
        p.Content = window
        Return previous
    End Function

    Public Function DetachWindow(ByVal index As Long) As ISalWindow
        Dim p As SalTabPage = Page(index)
        If p Is Nothing OrElse Not m_Attached.ContainsKey(p) Then Return Nothing
        Dim previous As ISalWindow = m_Attached(p)
        m_Attached.Remove(p)
        p.Content = Nothing
        Return previous
    End Function

    Public Function GetPageWindow(ByVal index As Long) As ISalWindow
        Dim p As SalTabPage = Page(index)
        If p Is Nothing Then Return Nothing
        ' When no window is attached, the page itself is returned as the window.
        If m_Attached.ContainsKey(p) Then Return m_Attached(p)
        Return p
    End Function

    ''' <summary>
    ''' A tab strip wraps its tabs on its own: rows, redraws and modes need nothing more.
    ''' </summary>
    Public Function SetRowCount(ByVal rows As Long, ByVal bRedraw As Boolean) As Boolean
        ' Returns True without changing anything; rows are left to the tab strip.
        Return True
    End Function

    ''' <summary>
    ''' Sends the message to every page.
    ''' </summary>
    Public Function SendMsgToChildren(ByVal MessageNum As Long, ByVal wParam As Object, ByVal lParam As Object) As Boolean
        ' Goes over the TabPages snapshot, so only SalTabPage items receive the message.
        For Each p As SalTabPage In TabPages()
            SalWindows.SendMsg(p, MessageNum, wParam, lParam)
        Next
        Return True
    End Function

    Public Function Update() As Boolean
        ' Forces a layout pass at once rather than waiting for the next one. Repaint does the
        ' same.
        Me.UpdateLayout()
        Return True
    End Function

    Public Function Repaint() As Boolean
        Me.UpdateLayout()
        Return True
    End Function

    Public Function CancelMode() As Boolean
        Return True
    End Function

End Class
End Namespace
