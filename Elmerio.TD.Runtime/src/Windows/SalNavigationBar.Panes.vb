Imports System.Drawing.Imaging
Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows

''' <summary>
''' A navigation bar: panes (SalNavigationPane) with their titles, icons and groups, and the
''' windows associated with a pane. Its layout can be saved under a key and loaded back.
''' </summary>
Partial Public Class SalNavigationBar

    ''' <summary>
    ''' Turns a SAL pane index into a pane. The range is checked on the Long before CInt, so an
    ''' index outside 0 to Count-1, however large, gives Nothing instead of an overflow. An item
    ''' that is not a SalNavigationPane also gives Nothing. Almost every method below relies on
    ''' this, so a bad index becomes a False result, never an exception: with three panes, index 3
    ''' or -1 gives False.
    ''' </summary>
    Private Function Pane(ByVal index As Long) As SalNavigationPane
        If index < 0 OrElse index >= Me.Panes.Count Then Return Nothing
        Return TryCast(Me.Panes(CInt(index)), SalNavigationPane)
    End Function

    ''' <summary>
    ''' Inserts a pane at index (appends at the count), its images read from the files named.
    ''' </summary>
    Public Function AddPane(ByVal index As Long, ByVal title As String, ByVal expandedImageFile As String, ByVal collapsedImageFile As String) As Boolean
        ' An empty or missing file name makes LoadImage return Nothing, so the pane is still
        ' added, just without that picture.
        Return AddPaneEx(index, title, LoadImage(expandedImageFile), LoadImage(collapsedImageFile))
    End Function

    Public Function AddPaneEx(ByVal index As Long, ByVal title As String, ByVal expandedImage As System.Drawing.Image, ByVal collapsedImage As System.Drawing.Image) As Boolean
        ' The index may equal Count, which appends. With two panes, index 2 adds a third at the
        ' end, while index 3 returns False and adds nothing.
        If index < 0 OrElse index > Me.Panes.Count Then Return False
        Dim newPane As New SalNavigationPane()
        newPane.Title = title
        newPane.ExpandedImage = expandedImage
        newPane.CollapsedImage = collapsedImage
        Me.Panes.Insert(CInt(index), newPane)
        Return True
    End Function

    Private Shared Function LoadImage(ByVal file As String) As System.Drawing.Image
        If String.IsNullOrEmpty(file) OrElse Not System.IO.File.Exists(file) Then Return Nothing
        ' Image.FromFile keeps the file open for as long as the image lives, so the picture file
        ' stays in use while the pane holds it.
        Return System.Drawing.Image.FromFile(file)
    End Function

    Public Function AddGroup(ByVal paneIdx As Long, ByVal groupIdx As Long, ByVal groupTitle As String, ByVal groupHeight As Long) As Boolean
        ' Only the pane index is checked here. The group position and height are left to
        ' SalNavigationPane.AddGroup, whose result is returned as it is.
        Dim p As SalNavigationPane = Pane(paneIdx)
        If p Is Nothing Then Return False
        Return p.AddGroup(CInt(groupIdx), groupTitle, groupHeight)
    End Function

    Private Function Group(ByVal paneIdx As Integer, ByVal groupIdx As Integer) As Wpf.Emulation.GroupSeparator
        Dim p As SalNavigationPane = Pane(paneIdx)
        If p Is Nothing Then Return Nothing
        ' Groups are counted among the pane's GroupSeparator children alone, so groupIdx 1 is the
        ' second separator even when other elements sit between them. ElementAtOrDefault gives
        ' Nothing for a negative or too large position instead of throwing.
        Return p.Children.OfType(Of Wpf.Emulation.GroupSeparator)().ElementAtOrDefault(groupIdx)
    End Function

    Public Function IsGroupExpanded(ByVal paneIdx As Integer, ByVal groupIdx As Integer) As Boolean
        Dim g As Wpf.Emulation.GroupSeparator = Group(paneIdx, groupIdx)
        ' False stands both for a collapsed group and for a group or pane that does not exist.
        Return g IsNot Nothing AndAlso g.IsExpanded
    End Function

    Public Function SetGroupExpanded(ByVal paneIdx As Integer, ByVal groupIdx As Integer, ByVal bExpand As Boolean) As Boolean
        Dim g As Wpf.Emulation.GroupSeparator = Group(paneIdx, groupIdx)
        If g Is Nothing Then Return False
        g.IsExpanded = bExpand
        Return True
    End Function

    Public Function RemovePane(ByVal index As Long) As Boolean
        Dim p As SalNavigationPane = Pane(index)
        If p Is Nothing Then Return False
        ' The pane is removed by reference, and the panes after it move down one index. An index
        ' kept for a later pane must be reduced by one.
        Me.Panes.Remove(p)
        Return True
    End Function

    Public Function GetActivePane() As Long
        ' The selected pane's position within Panes, in the same numbering that Pane and
        ' SetActivePane use.
        Return Me.Panes.IndexOf(Me.SelectedPane)
    End Function

    Public Function SetActivePane(ByVal index As Long) As Boolean
        Dim p As SalNavigationPane = Pane(index)
        If p Is Nothing Then Return False
        Me.SelectedPane = p
        Return True
    End Function

    ''' <summary>
    ''' The index of the pane with this name or title; -1 when none has it.
    ''' </summary>
    Public Function GetPageIndex(ByVal name As String) As Long
        ' Name is compared before Title, both ordinal and case-insensitive, and the first pane
        ' that matches wins: "ORDERS" finds a pane named "orders". Items that are not panes are
        ' skipped but still take up an index.
        For i As Integer = 0 To Me.Panes.Count - 1
            Dim p As SalNavigationPane = Pane(i)
            If p IsNot Nothing AndAlso (String.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(p.Title, name, StringComparison.OrdinalIgnoreCase)) Then Return i
        Next
        Return -1
    End Function

    Public Function GetPaneTitle(ByVal index As Long, ByRef title As String) As Boolean
        Dim p As SalNavigationPane = Pane(index)
        ' On False the ByRef title keeps whatever the caller passed in.
        If p Is Nothing Then Return False
        title = p.Title
        Return True
    End Function

    Public Function SetPaneTitle(ByVal index As Long, ByVal title As String) As Boolean
        Dim p As SalNavigationPane = Pane(index)
        If p Is Nothing Then Return False
        p.Title = title
        Return True
    End Function

    Public Function RenamePane(ByVal index As Long, ByVal title As String) As Boolean
        Return SetPaneTitle(index, title)
    End Function

    ''' <summary>
    ''' The pane's expanded or collapsed image as the bytes of a picture file.
    ''' </summary>
    Public Function GetPaneIcon(ByVal index As Long, ByRef image As Byte(), ByVal format As Long, ByVal bExpand As Boolean) As Boolean
        Dim p As SalNavigationPane = Pane(index)
        If p Is Nothing Then Return False
        Dim img As System.Drawing.Image = If(bExpand, p.ExpandedImage, p.CollapsedImage)
        If img Is Nothing Then Return False
        Dim pictureFormat As Long
        ' The chosen picture is encoded as PNG by SalPicture.ImageToBinary. False comes back when
        ' the pane has no picture for that state or the conversion yields Nothing.
        image = SalPicture.ImageToBinary(img, ImageFormat.Png, pictureFormat)
        Return image IsNot Nothing
    End Function

    Public Function SetPaneIcon(ByVal index As Long, ByVal image As Byte(), ByVal format As Long, ByVal bExpand As Boolean) As Boolean
        If image Is Nothing Then Return False
        ' The MemoryStream stays open with the new image, which GDI+ needs for an image read from
        ' a stream. Bytes that are not a picture make Image.FromStream throw.
        Return SetPaneIconFromResource(index, System.Drawing.Image.FromStream(New System.IO.MemoryStream(image)), bExpand)
    End Function

    Public Function SetPaneIconFromResource(ByVal index As Long, ByVal image As System.Drawing.Image, ByVal bExpand As Boolean) As Boolean
        Dim p As SalNavigationPane = Pane(index)
        If p Is Nothing Then Return False
        ' bExpand picks which of the two pictures is replaced; the other picture is kept.
        If bExpand Then p.ExpandedImage = image Else p.CollapsedImage = image
        Return True
    End Function

    Public Function EnablePane(ByVal index As Long, ByVal bEnable As Boolean) As Boolean
        Dim p As SalNavigationPane = Pane(index)
        If p Is Nothing Then Return False
        p.IsEnabled = bEnable
        Return True
    End Function

    Public Function IsPaneEnabled(ByVal index As Long) As Boolean
        Dim p As SalNavigationPane = Pane(index)
        Return p IsNot Nothing AndAlso p.IsEnabled
    End Function

    Public Function HidePage(ByVal index As Long) As Boolean
        Dim p As SalNavigationPane = Pane(index)
        If p Is Nothing Then Return False
        ' The pane is collapsed rather than removed, so it keeps its place in Panes and all
        ' indexes stay valid. ShowPage brings it back with the same index.
        p.Visibility = Visibility.Collapsed
        Return True
    End Function

    Public Function ShowPage(ByVal index As Long) As Boolean
        Dim p As SalNavigationPane = Pane(index)
        If p Is Nothing Then Return False
        p.Visibility = Visibility.Visible
        Return True
    End Function

    ''' <summary>
    ''' Adds a window of the form to a group of a pane.
    ''' </summary>
    Public Function AssociateChild(ByVal paneIdx As Long, ByVal groupIdx As Long, ByVal window As ISalWindow) As Boolean
        Dim p As SalNavigationPane = Pane(paneIdx)
        Dim element As FrameworkElement = TryCast(window, FrameworkElement)
        ' The window must be a WPF FrameworkElement to be placed in a group. Otherwise, or when
        ' the pane index is bad, nothing is added and the result is False.
        If p Is Nothing OrElse element Is Nothing Then Return False
        p.AddToGroup(element, CInt(groupIdx))
        Return True
    End Function

    Public Function DisassociateChild(ByVal paneIdx As Long, ByVal window As ISalWindow) As Boolean
        Dim p As SalNavigationPane = Pane(paneIdx)
        Dim element As FrameworkElement = TryCast(window, FrameworkElement)
        If p Is Nothing OrElse element Is Nothing OrElse Not p.HasControl(element) Then Return False
        ' Only a control the pane reports through HasControl is taken out. It is detached from the
        ' Panel that directly holds it, so the group it sat in need not be known.
        Dim parentPanel As System.Windows.Controls.Panel = TryCast(element.Parent, System.Windows.Controls.Panel)
        If parentPanel IsNot Nothing Then parentPanel.Children.Remove(element)
        Return True
    End Function

    ''' <summary>
    ''' The file under the user's application data that holds the layout saved under key.
    ''' </summary>
    Private Shared Function StateFile(ByVal key As String) As String
        ' The folder is the user's roaming application data plus two fixed subfolders.
        ' CreateDirectory does nothing when the folder exists, so the first save also works.
        Dim folder As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Elmerio", "NavigationBar")
        System.IO.Directory.CreateDirectory(folder)
        ' The key is used as the file name as it stands: key "Main" gives Main.xml in that folder.
        ' Two bars saved under one key share a single file.
        Return System.IO.Path.Combine(folder, key & ".xml")
    End Function

    Public Overloads Function SaveState(ByVal key As String) As Boolean
        ' Any layout saved earlier under the key is overwritten. I/O errors are thrown to the
        ' caller rather than turned into False.
        System.IO.File.WriteAllText(StateFile(key), MyBase.SaveState())
        Return True
    End Function

    Public Overloads Function LoadState(ByVal key As String) As Boolean
        Dim file As String = StateFile(key)
        ' A key that was never saved gives False and leaves the bar as it is. Otherwise the result
        ' is the base LoadState's verdict on the stored text.
        If Not System.IO.File.Exists(file) Then Return False
        Return MyBase.LoadState(System.IO.File.ReadAllText(file))
    End Function

End Class

End Namespace
