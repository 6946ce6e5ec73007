' Hosts controls inside one navigation pane and connects the pane to the SAL message system. The
' page starts as a canvas where AddToGroup places controls freely. AddGroup inserts titled group
' separators and, the first time, turns the canvas into a layout grid, after which hasExpanders
' stays True and each control lives in the group that follows a given separator. The focus,
' expand, collapse and resize overrides send SAM messages to the owning NavigationBar, tagged with
' this pane's index in its Panes. FireNativeEvent raises the matching public events and forwards
' create and destroy messages to descendants through a list it builds once, while FireUserEvent
' calls overridable hooks for subclasses. Parent lookups walk the ParentControl chain, and child
' enumeration and broadcasting go through the parent form's own messageable list.
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports Elmerio.TD.Runtime.SalSystem
Imports System.Windows.Controls
Imports System.Windows
Imports System.Drawing
Imports System.IO

Namespace Windows

    Public Class SalNavigationPane
        Inherits NavigationPane
        Implements ISalParentWindow
        Implements SalSystem.IVarLookupControl
        Implements IMessageable

#Region "Member Variables"
        ''' <summary>
        ''' Cache of descendant controls that receive SAM_Create and SAM_Destroy through
        ''' SendMsgToChildrenOfContainer. It stays Nothing until the first such send, which fills it
        ''' with PopulateMessageableControlList. Entries are only ever appended, so it is built once
        ''' and reused.
        ''' </summary>
        Protected m_MessageableControls As List(Of IMessageable)
        ''' <summary>
        ''' Backing store for hItem. Int64 and Long are the same VB type, so no conversion happens.
        ''' </summary>
        Protected m_hItem As Int64
#End Region

        Public Sub New()
            MyBase.New()
        End Sub

#Region "Property set routines"
        ''' <summary>
        ''' Loads the collapsed-state image from a file path. Null or empty paths are ignored. Any
        ''' load failure (missing file, unreadable format) is swallowed by the empty Catch, so the
        ''' previous CollapsedImage stays in place.
        ''' </summary>
        Public WriteOnly Property CollapsedImageName() As String
            Set(ByVal Value As String)
                If Not String.IsNullOrEmpty(Value) Then
                    Try
                        ' The extension test is case-insensitive through ToLower, so "PANE.ICO"
                        ' takes the icon path. Any other extension, or none, is handed to the
                        ' Bitmap constructor.
                        If Io.Path.GetExtension(Value).ToLower = ".ico" Then
                            ' Asks the icon file for its 16x16 image; System.Drawing picks the
                            ' closest size the file holds when there is no exact match.
                            Dim oIcon As New System.Drawing.Icon(Value, 16, 16)
                            MyBase.CollapsedImage = oIcon.ToBitmap
                            ' ToBitmap produces a separate Bitmap, so the Icon can be disposed
                            ' right after conversion without affecting CollapsedImage.
                            oIcon.Dispose()
                        Else
                            MyBase.CollapsedImage = New System.Drawing.Bitmap(Value)
                        End If
                    Catch
                    End Try
                End If
            End Set
        End Property

        ''' <summary>
        ''' Same as CollapsedImageName, except that icon files are read at 32x32 and the result goes
        ''' to ExpandedImage. Errors are likewise swallowed and leave the old image.
        ''' </summary>
        Public WriteOnly Property ExpandedImageName() As String
            Set(ByVal Value As String)
                If Not String.IsNullOrEmpty(Value) Then
                    Try
                        If Io.Path.GetExtension(Value).ToLower = ".ico" Then
                            Dim oIcon As New System.Drawing.Icon(Value, 32, 32)
                            MyBase.ExpandedImage = oIcon.ToBitmap
                            oIcon.Dispose()
                        Else
                            MyBase.ExpandedImage = New System.Drawing.Bitmap(Value)
                        End If
                    Catch
                    End Try
                End If
            End Set
        End Property

        ''' <summary>
        ''' Plain stored handle value. Nothing in this class reads it besides the getter.
        ''' </summary>
        Public Overrides Property hItem() As Long
            Get
                Return m_hItem
            End Get
            Set(ByVal Value As Long)
                m_hItem = Value
            End Set
        End Property

#End Region

#Region "Public methods"
        ''' <summary>
        ''' Finds the nearest ancestor that implements IVarLookupParent. It tests the direct
        ''' ParentControl first, then walks upward one ParentControl at a time until the chain ends.
        ''' Any exception is traced and the result is Nothing.
        ''' </summary>
        Public Function GetParent() As IVarLookupParent Implements IVarLookupControl.GetParent
            Dim ctrl As IControl
            Try
                If TypeOf Me.ParentControl Is IVarLookupParent Then
                    Return DirectCast(Me.ParentControl, IVarLookupParent)
                ElseIf Me.ParentControl IsNot Nothing Then
                    ' The direct parent was already tested above, so the walk starts at the
                    ' grandparent.
                    ctrl = Me.ParentControl.ParentControl
                    Do Until ctrl Is Nothing
                        If TypeOf ctrl Is IVarLookupParent Then
                            Return DirectCast(ctrl, IVarLookupParent)
                        End If
                        ctrl = ctrl.ParentControl
                    Loop
                End If
            Catch ex As Exception
                SalTrace.WriteLine("SalNavigationPane", "GetParent", ex.Message, TraceLevel.Error)
            End Try
            ' Reached when no ancestor qualifies, when ParentControl is Nothing, or after a traced
            ' exception.
            Return Nothing
        End Function

        ''' <summary>
        ''' Changes the layout of the page from canvas to layout grid.
        ''' </summary>
        ''' <remarks>There is no way to reverse this process.</remarks>
        Friend Function AddGroup(ByVal groupIdx As Integer, ByVal title As String, ByVal height As Int64) As Boolean
            ' Inserts a new, expanded GroupSeparator so that it becomes group number groupIdx.
            ' Separators already at that position and after it shift up by one. It returns True on
            ' success. It returns False for a negative index or when any step throws, for example
            ' when Content is neither a SalCanvas nor a LayoutGrid.
            Dim idx As Integer
            Dim curGroup As Integer
            Dim ctl As UIElement
            Dim frmrGroupSeparator As GroupSeparator
            Dim cnvPage As SalCanvas
            Dim lytGrdPage As LayoutGrid

            Try
                ' A negative index cannot match any separator count, so it is rejected with a
                ' warning before the page is touched.
                If groupIdx < 0 Then
                    SalTrace.WriteLine("SalNavigationPane", "AddGroup", "Unable to add group because group index is not valid.", TraceLevel.Warning)
                    Return False
                End If

                'Determine if we have to transform to a LayoutGrid
                If TypeOf Me.Content Is SalCanvas Then
                    'Transform
                    cnvPage = CType(Me.Content, SalCanvas)
                    ' The canvas children are copied out first because the loop below moves them
                    ' into a new container. Enumerating cnvPage.Children while changing it would
                    ' break the enumeration.
                    Dim movedCtls As New List(Of UIElement)
                    For Each ctl In cnvPage.Children
                        movedCtls.Add(ctl)
                    Next
                    cnvPage.Children.Clear()
                    lytGrdPage = New LayoutGrid()
                    Me.Content = lytGrdPage
                    ' hasExpanders must be True before the re-adds. Otherwise AddToGroup would
                    ' take its canvas path and try to cast the new LayoutGrid to a Canvas.
                    Me.hasExpanders = True
                    For Each ctl In movedCtls
                        ' With hasExpanders True and group 0, each old control is inserted before
                        ' the first separator, or appended when there is none yet. A child that is
                        ' not a FrameworkElement makes the cast throw, which ends in the Catch
                        ' below.
                        AddToGroup(CType(ctl, System.Windows.FrameworkElement), 0)
                    Next
                End If

                ' Counts separators in order until the groupIdx-th one is reached, leaving idx at
                ' its position. Example: children [Sep0, A, Sep1, B] with groupIdx 1 stops at idx
                ' 2, giving [Sep0, A, New, Sep1, B]. If there are fewer separators, the loop runs
                ' out and VB leaves idx at Children.Count, so the separator is appended.
                curGroup = -1
                For idx = 0 To (Me.Children.Count - 1)
                    ctl = Me.Children(idx)
                    If TypeOf ctl Is GroupSeparator Then
                        curGroup += 1
                        If groupIdx = curGroup Then
                            Exit For
                        End If
                    End If
                Next
                frmrGroupSeparator = New GroupSeparator()
                frmrGroupSeparator.Title = title
                ' The Int64 height becomes the separator's Double height unchanged, for example 30
                ' becomes 30.0.
                frmrGroupSeparator.Height = CType(height, System.Double)
                frmrGroupSeparator.IsExpanded = True
                lytGrdPage = CType(Me.Content, LayoutGrid)
                ' Content is a LayoutGrid here, either converted above or already in place. If it
                ' is anything else, this cast throws and the method returns False.
                lytGrdPage.Insert(idx, frmrGroupSeparator, False)
                Me.Arrange()
                Return True
            Catch ex As Exception
                SalTrace.WriteLine("SalNavigationPane", "AddGroup", ex.Message, TraceLevel.Error)
            End Try
            ' Only reached after a traced exception.
            Return False
        End Function

        ''' <summary>
        ''' Adds an element to a group.  The first element in a group may need to resize all the rows to fit the largest element
        ''' </summary>
        ''' <param name="group">A value equal to or greater than 0.</param>
        Friend Sub AddToGroup(ByVal control As System.Windows.FrameworkElement, ByVal group As Integer)
            ' Places a control according to the page's mode. An empty canvas page is converted to
            ' a layout grid. A grouped page puts the control just before the separator numbered
            ' group, with visibility taken from the separator before it. A canvas page that still
            ' holds controls stacks it at the pane's width. Group numbering matches AddGroup:
            ' group 0 is everything before the first separator.
            Dim idx As Integer
            Dim lytPage As LayoutGrid
            Dim curGroup As GroupSeparator
            Dim ctl As System.Windows.UIElement
            Dim isExpanded As Boolean
            Dim curGroupNbr As Integer

            ' The Canvas cast is only evaluated while hasExpanders is False. If Content is not a
            ' Canvas then, it throws, and nothing here catches it. This path adds the control
            ' and returns, so the grouped branch below does not run for it.
            If (Not hasExpanders AndAlso CType(Me.Content, System.Windows.Controls.Canvas).Children.Count = 0) Then
                'When moving a control out of a tabs group, the tab group only has one element and then is deleted to save a layer of containers.  In the process, the element is moved out of the group and automatically remove itself.
                'Because of this, when we add the element back, the tab group is empty and we convert the layout to LayoutGrid.

                'Convert the layout of the entire page from a Canvas to a Grid layout.
                SwitchToLayoutGrid()
                ' Double.NaN height lets WPF size the element automatically, so the control takes
                ' its natural height in the new grid.
                control.Visibility = System.Windows.Visibility.Visible
                control.Height = Double.NaN

                CType(Me.Content, LayoutGrid).Add(control, True)
                CType(Me.Content, LayoutGrid).SetElementVisibility(control, System.Windows.Visibility.Visible)
                Me.Arrange()
                Exit Sub
            End If

            ' Grouped mode: Content is a LayoutGrid and every non-separator child belongs to the
            ' group after the nearest preceding separator.
            If hasExpanders Then
                lytPage = CType(Me.Content, LayoutGrid)

                ' NaN width plus Stretch makes the control fill the grid column instead of keeping
                ' a fixed width.
                control.Width = Double.NaN
                control.HorizontalAlignment = System.Windows.HorizontalAlignment.Stretch
                If Not TypeOf (control) Is Expander Then
                    ' Expanders are left out here; every other control reports its later
                    ' visibility changes through elmt_IsVisibleChanged.
                    AddHandler control.IsVisibleChanged, AddressOf elmt_IsVisibleChanged
                End If

                isExpanded = True
                ' Group 0 means "before the first separator". Such a control is always made
                ' visible, whatever the separators' states. If there is no separator, the loop
                ' finds nothing and the control is appended below.
                If group = 0 Then
                    For idx = 0 To (Me.Children.Count - 1)
                        ctl = Me.Children(idx)

                        If TypeOf ctl Is GroupSeparator Then
                            control.Visibility = System.Windows.Visibility.Visible
                            childVisibility.Item(control) = control.Visibility
                            ' Inserting at the separator's index pushes the separator down by one,
                            ' so the control becomes the last item of group 0.
                            lytPage.Insert(idx, control)
                            Exit Sub
                        End If
                    Next
                Else
                    'Make it be added to a specific group
                    curGroupNbr = 0
                    isExpanded = True
                    ' Walks the separators, counting them in curGroupNbr. Example: [A, Sep0, B,
                    ' Sep1] with group 1 skips Sep0 at idx 1 and records its IsExpanded. Sep1 then
                    ' matches at idx 3, giving [A, Sep0, B, X, Sep1], and X is visible only if
                    ' Sep0 is expanded.
                    For idx = 0 To (Me.Children.Count - 1)
                        ctl = Me.Children(idx)
                        If TypeOf ctl Is GroupSeparator Then
                            'If we have matched the group nbr then we add the element
                            curGroup = CType(ctl, GroupSeparator)
                            If curGroupNbr = group Then
                                'Found the group now see if it's expanded.
                                If isExpanded Then
                                    control.Visibility = System.Windows.Visibility.Visible
                                Else
                                    control.Visibility = System.Windows.Visibility.Collapsed
                                End If
                                lytPage.Insert(idx, control)
                                childVisibility.Item(control) = control.Visibility
                                Me.Arrange()
                                Exit Sub
                            Else
                                'Don't forget that the first element in a group sets the size of the group.
                                If Double.IsNaN(curGroup.Height) Then
                                    ' A separator passed over with an automatic (NaN) height is
                                    ' fixed at 20, and its grid row is set to match. This only
                                    ' touches separators before the target group.
                                    curGroup.Height = 20
                                    lytPage.SetRowHeight(idx, 20)
                                End If
                                ' The next group's contents are shown or hidden according to this
                                ' separator, which sits directly above them.
                                isExpanded = curGroup.IsExpanded
                            End If
                            curGroupNbr += 1
                        End If
                    Next
                End If

                ' Reached when group 0 found no separator, or when group is larger than the number
                ' of separators. The control is appended at the end, under the last separator's
                ' expansion state, or visible when there are no separators.
                If isExpanded Then
                    control.Visibility = System.Windows.Visibility.Visible
                Else
                    control.Visibility = System.Windows.Visibility.Collapsed
                End If
                ' childVisibility records each control's intended visibility next to the grid's
                ' own state, keyed by the control.
                childVisibility.Item(control) = control.Visibility
                lytPage.Add(control, True)

                'If this is a treeview we want to expand it to fill the group.
                If TypeOf control Is Wpf.Emulation.TreeView Then
                    ' Clearing the height lets a tree view stretch over the whole row instead of
                    ' keeping a fixed size.
                    control.Height = Double.NaN
                End If
            Else
                'No expanders so it goes on a canvas
                control.Visibility = System.Windows.Visibility.Visible
                control.HorizontalAlignment = System.Windows.HorizontalAlignment.Stretch
                ' On the canvas the control is sized to the pane's current ActualWidth. It is not
                ' resized later by this method.
                control.Width = Me.ActualWidth
                Me.Children.Add(control)
                ' Only forms are pinned to the canvas origin. Other controls keep whatever
                ' Canvas.Top and Canvas.Left they already carry.
                If TypeOf control Is Form Then
                    'The form default Left and Top will offset the location of the form from where we want it.
                    Canvas.SetTop(control, 0)
                    Canvas.SetLeft(control, 0)
                End If
            End If
            ' Re-lays out the page after a grouped append or a canvas add. The group-0 insert and
            ' the specific-group insert return earlier.
            Me.Arrange()
        End Sub


        ''' <summary>
        ''' Sets the mode flag before swapping the content, so later AddToGroup calls take the
        ''' grouped branch. Any children of the old canvas are dropped with it, so callers use this
        ''' only when the canvas is empty.
        ''' </summary>
        Private Sub SwitchToLayoutGrid()
            'Make sure to create our layout grid and assign it to the page's content.
            Me.hasExpanders = True
            Me.Content = New LayoutGrid()
        End Sub

        ''' <summary>
        ''' Membership test against Children by the Contains method of that collection.
        ''' </summary>
        Friend Function HasControl(ByVal control As System.Windows.FrameworkElement) As Boolean
            Return (Children.Contains(control))
        End Function

        ''' <summary>
        ''' Returns true if ctl is a valid lightweight but not a label or line
        ''' or if we are working with statics as windowed label  and frame.
        ''' </summary>
        Private Function IsNotAnInvalidLightweight(ByVal ctl As IControl) As Boolean
            ' Labels, lines and frames are excluded only while statics are not treated as windows.
            ' With bStaticsAsWindows True, every IMessageable control passes.
            If SalManagedForm.bStaticsAsWindows = False AndAlso (TypeOf ctl Is SalLabel OrElse TypeOf ctl Is SalLine OrElse TypeOf ctl Is SalFrame) Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Appends the messageable descendants of ctlContainer to m_MessageableControls in three
        ''' passes. Each container's children are added before the container itself. Forms are
        ''' neither added nor searched. Toolbars contribute only their children. Example: controls
        ''' [Btn, Pic1, Tb, Pic2] yield Btn, then Pic2's children and Pic2, then Pic1's children and
        ''' Pic1, then Tb's children.
        ''' </summary>
        Protected Sub PopulateMessageableControlList(ByVal ctlContainer As IControl)
            Dim ctl As IControl

            Try
                ' The list is created on the first call only. Recursive calls and later passes
                ' share and extend it.
                If m_MessageableControls Is Nothing Then
                    m_MessageableControls = New List(Of IMessageable)
                End If

                'Forms get profiled latest.  Use close loop to pick up dynamically created controls
                'Class based code will take care of additional dynamic stuff
                For i As Integer = 0 To ctlContainer.Controls.Count - 1
                    ctl = ctlContainer.Controls(i)
                    ' First pass, in forward order: every control except forms, picture boxes and
                    ' toolbars.
                    If TypeOf ctl IsNot Form AndAlso _
                       TypeOf ctl IsNot PictureBox AndAlso _
                       TypeOf ctl IsNot SalToolbar Then
                        ' Recursing before the Add puts descendants ahead of their container in
                        ' the list, so they get messages first.
                        If ctl.Controls.Count > 0 Then
                            PopulateMessageableControlList(ctl)
                        End If
                        If TypeOf ctl Is IMessageable AndAlso Me.IsNotAnInvalidLightweight(ctl) Then
                            m_MessageableControls.Add(CType(ctl, IMessageable))
                        End If
                    End If
                Next

                'Pictureboxes aren't forms, yet they are windows, need them too
                For i As Integer = ctlContainer.Controls.Count - 1 To 0 Step -1
                    ctl = ctlContainer.Controls(i)
                    If TypeOf ctl Is PictureBox Then
                        If ctl.Controls.Count > 0 Then
                            PopulateMessageableControlList(ctl)
                        End If
                        If TypeOf ctl Is IMessageable AndAlso Me.IsNotAnInvalidLightweight(ctl) Then
                            m_MessageableControls.Add(CType(ctl, IMessageable))
                        End If
                    End If
                Next

                ' Third pass, in reverse order: a toolbar's children are collected, but the
                ' toolbar itself is never added.
                For i As Integer = ctlContainer.Controls.Count - 1 To 0 Step -1
                    ctl = ctlContainer.Controls(i)
                    If TypeOf ctl Is SalToolbar Then
                        If ctl.Controls.Count > 0 Then
                            PopulateMessageableControlList(ctl)
                        End If
                    End If
                Next
            Catch ex As Exception
                ' After an exception the entries gathered so far stay in the list, and the list is
                ' not rebuilt later because it is no longer Nothing.
                SalTrace.WriteLine("SalNavigationPane", "PopulateMessageableControlList", "Exception occurred: " & ex.Message, TraceLevel.Error)
            End Try
        End Sub

        ''' <summary>
        ''' Sends one message to every cached messageable descendant, building the cache on first
        ''' use. A failure on one recipient is traced and the loop moves on to the next. It returns
        ''' True in every case, including after a traced exception.
        ''' </summary>
        Protected Function SendMsgToChildrenOfContainer(ByVal MessageNum As Int64, ByVal wParam As Object, ByVal lParam As Object) As Boolean
            Dim iMsgRecipient As IMessageable
            Dim iEndOrig As Integer
            Dim iStart As Integer

            Try
                If m_MessageableControls Is Nothing Then
                    PopulateMessageableControlList(Me)
                End If

                iMsgRecipient = Nothing
                Try
                    'sends the message to those controls that exist at the time the iterator is created
                    For Each iMsgRecipient In m_MessageableControls
                        Try
                            ' SendMsg errors, including any InvalidOperationException, are caught
                            ' here per recipient. Only the list enumerator's own exception reaches
                            ' the handler below.
                            SalWindows.SendMsg(iMsgRecipient, MessageNum, wParam, lParam)
                        Catch ex As Exception
                            SalTrace.WriteLine("SalNavigationPane", "SendMsgToChildrenOfContainer", _
                                               SalWindows.GetSendMsgErrorText(iMsgRecipient, MessageNum) & "Exception:  " & ex.Message, _
                                               TraceLevel.Error)
                        End Try
                    Next
                Catch ex As InvalidOperationException
                    ' The cached list changed while the For Each was running, for example because
                    ' a handler created a control. The code finds the last recipient in the
                    ' changed list and sends to everything after it, by index. Example: [A, B, C]
                    ' where sending to B appends D resumes at index 2, reaching C and D. If B is
                    ' no longer in the list, the search ends with iStart one past the end and
                    ' nothing more is sent.
                    iEndOrig = m_MessageableControls.Count - 1
                    If iMsgRecipient IsNot Nothing Then
                        For iStart = 0 To iEndOrig
                            If m_MessageableControls(iStart) Is iMsgRecipient Then
                                iStart += 1
                                Exit For
                            End If
                        Next
                    Else
                        ' With no recipient recorded, sending restarts from the first entry.
                        iStart = 0
                    End If
                    ' These resumed sends have no per-recipient Catch, so one failure ends the
                    ' loop in the outer handler.
                    For j As Integer = iStart To iEndOrig
                        SalWindows.SendMsg(m_MessageableControls(j), MessageNum, wParam, lParam)
                    Next
                End Try
            Catch ex As Exception
                SalTrace.WriteLine("SalNavigationPane", "SendMsgToChildrenOfContainer", "Exception occurred: " & ex.Message, TraceLevel.Error)
            End Try
            Return True
        End Function
#End Region

#Region "Native Events"
        ''' <summary>
        ''' Raised by FireNativeEvent for the matching SAM navigation messages. Handlers receive the
        ''' same arguments object.
        ''' </summary>
        Public Event NavResize(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Event Expand(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        Public Event Collapse(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
#End Region

#Region "Native Event Raisers"
        ''' <summary>
        ''' Empty hooks that FireUserEvent calls for the three navigation messages. Subclasses
        ''' override them to react.
        ''' </summary>
        Protected Overridable Sub OnNavResize(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnNavGroupExpand(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub

        Protected Overridable Sub OnNavGroupCollapse(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
        End Sub
#End Region

#Region "Visible Overrides"

        ''' <summary>
        ''' Tells the navigation bar that it has focus. wParam carries the control that last had
        ''' focus, or zero when none is recorded. Failures are traced.
        ''' </summary>
        Public Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
            MyBase.OnGotFocus(e)

            Try
                'This block logic is from the MFC stub for 4103
                If SalManagedForm.LastControlWithFocus Is Nothing Then
                    SalWindows.SendMsg(DirectCast(NavigationBar, IMessageable), SalWindows.SAM_SetFocus, SalMsgParam.Zero, SalMsgParam.Zero)
                Else
                    SalWindows.SendMsg(DirectCast(NavigationBar, IMessageable), SalWindows.SAM_SetFocus, SalManagedForm.LastControlWithFocus, SalMsgParam.Zero)
                End If
            Catch ex As Exception
                SalTrace.WriteLine("SalNavigationPane", "OnGotFocus", ex.Message, TraceLevel.Error)
            End Try
        End Sub

        ''' <summary>
        ''' Sends WM_KILLFOCUS and then SAM_KillFocus to the navigation bar. For SAM_KillFocus,
        ''' wParam names whichever control is taking focus, or zero when none is known.
        ''' </summary>
        Public Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
            Dim nextCtrl As Object
            MyBase.OnLostFocus(e)

            SalWindows.SendMsg(DirectCast(NavigationBar, IMessageable), SalWindows.WM_KILLFOCUS, hwnd, SalMsgParam.Zero)
            ' When focus is still reported on the bar itself, the intended next control comes from
            ' NextControlToGetFocus instead of GetFocus.
            If SalWindows.GetFocus() Is CType(NavigationBar, Object) Then
                If SalManagedForm.NextControlToGetFocus Is Nothing Then
                    SalWindows.SendMsg(DirectCast(NavigationBar, IMessageable), SalWindows.SAM_KillFocus, SalMsgParam.Zero, SalMsgParam.Zero)
                Else
                    SalWindows.SendMsg(DirectCast(NavigationBar, IMessageable), SalWindows.SAM_KillFocus, SalManagedForm.NextControlToGetFocus, SalMsgParam.Zero)
                End If
            Else
                nextCtrl = SalWindows.GetFocus()
                If nextCtrl Is Nothing Then
                    SalWindows.SendMsg(DirectCast(NavigationBar, IMessageable), SalWindows.SAM_KillFocus, SalMsgParam.Zero, SalMsgParam.Zero)
                Else
                    SalWindows.SendMsg(DirectCast(NavigationBar, IMessageable), SalWindows.SAM_KillFocus, nextCtrl, SalMsgParam.Zero)
                End If
            End If
            'Makes sure that the control that last had focus, will have focus when the form regains focus
            SalManagedForm.LastControlWithFocus = DirectCast(NavigationBar, SalNavigationBar)
        End Sub

        Protected Overrides Sub OnCollapsed(ByVal groupNumber As Integer)
            MyBase.OnCollapsed(groupNumber)
            ' wParam is this pane's position in NavigationBar.Panes and lParam is the group
            ' number, so one bar can tell apart groups from several panes.
            SalWindows.SendMsg(DirectCast(NavigationBar, IMessageable), SalWindows.SAM_NavGroupCollapsed, NavigationBar.Panes.IndexOf(Me), groupNumber)
        End Sub

        Protected Overrides Sub OnExpanded(ByVal groupNumber As Integer)
            MyBase.OnExpanded(groupNumber)
            SalWindows.SendMsg(DirectCast(NavigationBar, IMessageable), SalWindows.SAM_NavGroupExpanded, NavigationBar.Panes.IndexOf(Me), groupNumber)
        End Sub

        Protected Overrides Sub OnResize(ByVal size As System.Drawing.Size)
            MyBase.OnResize(size)
            If NavigationBar IsNot Nothing Then
                ' The check on NavigationBar lets resizes before the pane is attached to a bar
                ' pass without a message. lParam is the Boolean Height < Width + 16. For example,
                ' 100 wide by 80 high gives 80 < 116, so True, while 20 wide by 200 high gives 200
                ' < 36, so False.
                SalWindows.SendMsg(DirectCast(NavigationBar, IMessageable), SalWindows.SAM_NavResize, NavigationBar.Panes.IndexOf(Me), size.Height < (16 + size.Width))
            End If
        End Sub
#End Region

#Region "IVarLookupControl - variable lookup interface"
        ''' <summary>
        ''' Variable lookups by name are not served by this pane. Each overload writes a warning
        ''' trace, and the getters return Nothing.
        ''' </summary>
        Public Function LateGet(ByVal varName As String) As Object Implements IVarLookupControl.LateGet
            SalTrace.WriteLine("SalNavigationPane", "LateGet", "Method not implemented", TraceLevel.Warning)
            Return Nothing
        End Function

        Public Function LateGet(ByVal varName As String, ByVal errorOnNotFound As Boolean) As Object Implements IVarLookupControl.LateGet
            SalTrace.WriteLine("SalNavigationPane", "LateGet", "Method not implemented", TraceLevel.Warning)
            Return Nothing
        End Function

        Public Sub LateSet(ByVal varName As String, ByVal newValue As Object) Implements IVarLookupControl.LateSet
            SalTrace.WriteLine("SalNavigationPane", "LateSet", "Method not implemented", TraceLevel.Warning)
        End Sub

        Public Sub LateSet(ByVal varName As String, ByVal newValue As Object, ByVal errorOnNotFound As Boolean) Implements IVarLookupControl.LateSet
            SalTrace.WriteLine("SalNavigationPane", "LateSet", "Method not implemented", TraceLevel.Warning)
        End Sub
#End Region

#Region "IMessageable"

        ''' <summary>
        ''' FireNativeEvent falls through to this when a message was not marked Processed. Here it
        ''' only writes a trace.
        ''' </summary>
        Public Sub FireClassEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireClassEvent
            SalTrace.WriteLine("SalNavigationPane", "FireClassEvent", "Method not implemented", TraceLevel.Warning)
        End Sub

        ''' <summary>
        ''' Raises the public event for each SAM navigation message. It forwards create and destroy
        ''' to descendants, and the first forward builds the cached list. Every message, handled
        ''' here or not, then goes to FireClassEvent unless a handler set Processed.
        ''' </summary>
        Friend Sub FireNativeEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireNativeEvent
            Select Case MsgEventArgs.Message
                Case SalWindows.SAM_NavResize
                    RaiseEvent NavResize(MsgEventArgs)
                Case SalWindows.SAM_NavGroupExpanded
                    RaiseEvent Expand(MsgEventArgs)
                Case SalWindows.SAM_NavGroupCollapsed
                    RaiseEvent Collapse(MsgEventArgs)
                ' Create and destroy are passed on with zero parameters rather than the original
                ' wParam and lParam.
                Case SalWindows.SAM_Create
                    SendMsgToChildrenOfContainer(SalWindows.SAM_Create, 0, 0)
                Case SalWindows.SAM_Destroy
                    SendMsgToChildrenOfContainer(SalWindows.SAM_Destroy, 0, 0)
            End Select

            If MsgEventArgs.Processed = False Then
                FireClassEvent(MsgEventArgs)
            End If
        End Sub

        ''' <summary>
        ''' Routes the three navigation messages to the overridable hooks. Every other message only
        ''' writes a warning trace.
        ''' </summary>
        Public Sub FireUserEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireUserEvent
            Select Case MsgEventArgs.Message
                Case SalWindows.SAM_NavResize
                    OnNavResize(MsgEventArgs)
                Case SalWindows.SAM_NavGroupExpanded
                    OnNavGroupExpand(MsgEventArgs)
                Case SalWindows.SAM_NavGroupCollapsed
                    OnNavGroupCollapse(MsgEventArgs)
                Case Else
                    SalTrace.WriteLine("SalNavigationPane", "FireUserEvent", "Method not implemented", TraceLevel.Warning)
            End Select
        End Sub
#End Region

#Region "ISalWindow Members"
        'Order members in the same as in Emulation API Developer Guide

        ReadOnly Property hwnd() As Integer Implements IMessageable.hwnd
            Get
                SalTrace.WriteLine("SalNavigationPane", "hwnd", "Method not implemented", TraceLevel.Warning)
            End Get
        End Property

        ''' <summary>
        ''' Delegates to BringToFront and reports success unconditionally.
        ''' </summary>
        Public Function BringWindowToTop() As Boolean Implements ISalWindow.BringWindowToTop
            BringToFront()
            Return True
        End Function

        ''' <summary>
        ''' From here on, members whose body is only a trace call return their type's default value
        ''' (False, 0 or Nothing), because VB returns that when no Return statement runs.
        ''' </summary>
        Public Function Center() As Boolean Implements ISalWindow.Center
            SalTrace.WriteLine("SalNavigationPane", "Center", "Method not implemented", TraceLevel.Warning)
        End Function

        Public Function ContextMenuSetPopup(ByVal menuName As SalContextMenu, ByVal flags As Int64) As Boolean Implements ISalWindow.ContextMenuSetPopup
            SalTrace.WriteLine("SalNavigationPane", "ContextMenuSetPopup", "Method not implemented", TraceLevel.Warning)
        End Function

        ''' <summary>
        ''' This flag is what GetFirstChild-style type masks test against for this pane.
        ''' </summary>
        ReadOnly Property ControlType() As Long Implements ISalWindow.ControlType
            Get
                Return SalWinTypeFlags.NavPane
            End Get
        End Property

        Public Function CursorClear(ByVal lngType As Int64) As Boolean Implements ISalWindow.CursorClear
            SalTrace.WriteLine("SalNavigationPane", "CursorClear", "Method not implemented", TraceLevel.Warning)
        End Function

        Public Function CursorSet(ByVal curResource As Object, ByVal lngType As Int64) As Boolean Implements ISalWindow.CursorSet
            SalTrace.WriteLine("SalNavigationPane", "CursorSet", "Method not implemented", TraceLevel.Warning)
        End Function

        Public Function CursorSetFile(ByVal sFile As String, ByVal lngType As Int64) As Boolean Implements ISalWindow.CursorSetFile
            SalTrace.WriteLine("SalNavigationPane", "CursorSetFile", "Method not implemented", TraceLevel.Warning)
        End Function

        Public Function CursorSet(ByVal curResource() As Byte, ByVal lngType As Int64) As Boolean

        End Function

        ''' <summary>
        ''' Callers going through ISalWindow.Enabled reach this property; code using the class
        ''' directly sees it under the name Enabled1.
        ''' </summary>
        Property Enabled1() As Boolean Implements ISalWindow.Enabled
            Get
                SalTrace.WriteLine("SalNavigationPane", "Enabled1", "Method not implemented", TraceLevel.Warning)
            End Get
            Set(ByVal Value As Boolean)
                SalTrace.WriteLine("SalNavigationPane", "Enabled1", "Method not implemented", TraceLevel.Warning)
            End Set
        End Property

        Public Function FontGet(ByRef FontName As String, ByRef Size As Elmerio.TD.Runtime.SalSystem.SalDecimal, ByRef EnhancementFlags As Elmerio.TD.Runtime.SalSystem.SalDecimal) As Boolean Implements ISalWindow.FontGet
            SalTrace.WriteLine("SalNavigationPane", "FontGet", "Method not implemented", TraceLevel.Warning)
        End Function

        Public Function FontGet(ByRef FontName As String, ByRef Size As Elmerio.TD.Runtime.SalSystem.SalDecimal, ByRef EnhancementFlags As Elmerio.TD.Runtime.SalSystem.SalLong) As Boolean Implements ISalWindow.FontGet
            SalTrace.WriteLine("SalNavigationPane", "FontGet", "Method not implemented", TraceLevel.Warning)
        End Function

        Public Function FontGet(ByRef FontName As String, ByRef Size As Elmerio.TD.Runtime.SalSystem.SalLong, ByRef EnhancementFlags As Elmerio.TD.Runtime.SalSystem.SalDecimal) As Boolean Implements ISalWindow.FontGet
            SalTrace.WriteLine("SalNavigationPane", "FontGet", "Method not implemented", TraceLevel.Warning)
        End Function

        Public Function FontGet(ByRef FontName As String, ByRef Size As Elmerio.TD.Runtime.SalSystem.SalLong, ByRef EnhancementFlags As Elmerio.TD.Runtime.SalSystem.SalLong) As Boolean Implements ISalWindow.FontGet
            SalTrace.WriteLine("SalNavigationPane", "FontGet", "Method not implemented", TraceLevel.Warning)
        End Function

        Public Function FontSet(ByVal FontName As String, ByVal Size As Int64, ByVal EnhancementFlags As Int64) As Boolean Implements ISalWindow.FontSet
            SalTrace.WriteLine("SalNavigationPane", "FontSet", "Method not implemented", TraceLevel.Warning)
        End Function

        Public Function FormUnitsToPixels(ByVal FormUnits As Decimal, ByVal bVertical As Boolean) As Int64 Implements ISalWindow.FormUnitsToPixels
            SalTrace.WriteLine("SalNavigationPane", "FormUnitsToPixels", "Method not implemented", TraceLevel.Warning)
        End Function

        ''' <summary>
        ''' Returns the control's Name through the ByRef argument and always reports success.
        ''' </summary>
        Public Function GetItemName(ByRef strItemName As String) As Boolean Implements ISalWindow.GetItemName
            strItemName = Name
            Return True
        End Function

        Public Function GetLocation(ByRef X As Elmerio.TD.Runtime.SalSystem.SalDecimal, ByRef Y As Elmerio.TD.Runtime.SalSystem.SalDecimal) As Boolean Implements ISalWindow.GetLocation
            SalTrace.WriteLine("SalNavigationPane", "GetLocation", "Method not implemented", TraceLevel.Warning)
        End Function

        Public Function GetNextChild(ByVal lngTypeMask As Int64) As ISalWindow Implements ISalWindow.GetNextChild
            SalTrace.WriteLine("SalNavigationPane", "GetNextChild", "Method not implemented", TraceLevel.Warning)
        End Function

        ''' <summary>
        ''' Converts the pane's pixel Width and Height to form units relative to the form found by
        ''' FindForm. The Boolean selects the vertical conversion for the height.
        ''' </summary>
        Public Function GetSize(ByRef Width As Elmerio.TD.Runtime.SalSystem.SalDecimal, ByRef Height As Elmerio.TD.Runtime.SalSystem.SalDecimal) As Boolean Implements ISalWindow.GetSize
            Width.Value = SalWindows.PixelsToFormUnits(CLng(Me.Width), False, MyBase.FindForm)
            Height.Value = SalWindows.PixelsToFormUnits(CLng(Me.Height), True, MyBase.FindForm)
            Return True
        End Function

        Public Function GetState() As Long Implements ISalWindow.GetState
            SalTrace.WriteLine("SalNavigationPane", "GetState", "Method not implemented", TraceLevel.Warning)
        End Function

        Public Function GetText(ByRef Text As String, ByVal MaxLength As Int64) As Long Implements ISalWindow.GetText
            SalTrace.WriteLine("SalNavigationPane", "GetText", "Method not implemented", TraceLevel.Warning)
        End Function

        Public Function Invalidate() As Boolean Implements ISalWindow.Invalidate
            SalTrace.WriteLine("SalNavigationPane", "Invalidate1", "Method not implemented", TraceLevel.Warning)
        End Function

        Public Function MoveObject(ByVal X As Decimal, ByVal Y As Decimal) As Boolean Implements ISalWindow.MoveObject
            SalTrace.WriteLine("SalNavigationPane", "MoveObject", "Method not implemented", TraceLevel.Warning)
        End Function

        Public Sub OnTick(ByVal sender As Object, ByVal e As System.EventArgs) Implements ISalWindow.OnTick
            SalTrace.WriteLine("SalNavigationPane", "OnTick", "Method not implemented", TraceLevel.Warning)
        End Sub

        ''' <summary>
        ''' The window a class instance of the program stands for (its SAL root): when set, it
        ''' gives the parent form.
        ''' </summary>
        Private m_AltRoot As ISalWindow

        ''' <summary>
        ''' Once set, ParentForm defers to this root instead of looking at the navigation bar.
        ''' </summary>
        Protected Sub SetAltRoot(ByVal newRoot As ISalWindow)
            m_AltRoot = newRoot
        End Sub

        ''' <summary>
        ''' Resolves the owning form. An alternate root wins. Otherwise the navigation bar's parent
        ''' is used when it is an ISalParentWindow, and the result is Nothing when it is not.
        ''' </summary>
        ReadOnly Property ParentForm() As ISalParentWindow Implements ISalWindow.ParentForm
            Get
                If m_AltRoot IsNot Nothing Then Return m_AltRoot.ParentForm
                If TypeOf (NavigationBar.ParentControl) Is ISalParentWindow Then
                    Return DirectCast(NavigationBar.ParentControl, ISalParentWindow)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public Function PixelsToFormUnits(ByVal NumPixels As Int64, ByVal bVertical As Boolean) As Decimal Implements ISalWindow.PixelsToFormUnits
            SalTrace.WriteLine("SalNavigationPane", "PixelsToFormUnits", "Method not implemented", TraceLevel.Warning)
        End Function

        Public Function PutFocus() As Boolean Implements ISalWindow.PutFocus
            SalTrace.WriteLine("SalNavigationPane", "PutFocus", "Method not implemented", TraceLevel.Warning)
        End Function

        Public Function SalColorGet(ByVal salColorIndex As Int64) As Long Implements ISalWindow.SalColorGet
            SalTrace.WriteLine("SalNavigationPane", "SalColorGet", "Method not implemented", TraceLevel.Warning)
        End Function

        Public Function SalColorSet(ByVal salColorIndex As Int64, ByVal salColor As Int64) As Boolean Implements ISalWindow.SalColorSet
            SalTrace.WriteLine("SalNavigationPane", "SalColorSet", "Method not implemented", TraceLevel.Warning)
        End Function

        Public Function SetLocation(ByVal X As Decimal, ByVal Y As Decimal) As Boolean Implements ISalWindow.SetLocation
            SalTrace.WriteLine("SalNavigationPane", "SetLocation", "Method not implemented", TraceLevel.Warning)
        End Function

        Public Function SetSize(ByVal Width As Decimal, ByVal Height As Decimal) As Boolean Implements ISalWindow.SetSize
            SalTrace.WriteLine("SalNavigationPane", "SetSize", "Method not implemented", TraceLevel.Warning)
        End Function

        Public Function StatusGetText(ByRef Text As String, ByVal MaxLen As Int64) As Long Implements ISalWindow.StatusGetText
            SalTrace.WriteLine("SalNavigationPane", "StatusGetText", "Method not implemented", TraceLevel.Warning)
        End Function

        Public Function StatusSetText(ByVal Text As String) As Boolean Implements ISalWindow.StatusSetText
            SalTrace.WriteLine("SalNavigationPane", "StatusSetText", "Method not implemented", TraceLevel.Warning)
        End Function

        ''' <summary>
        ''' Unlike the Boolean stubs, the getter returns an empty string rather than Nothing.
        ''' </summary>
        Public Property Text1() As String Implements ISalWindow.Text
            Get
                SalTrace.WriteLine("SalNavigationPane", "Text1", "Method not implemented", TraceLevel.Warning)
                Return String.Empty
            End Get
            Set(ByVal Value As String)
                SalTrace.WriteLine("SalNavigationPane", "Text1", "Method not implemented", TraceLevel.Warning)
            End Set
        End Property

        Public Function TrackPopupMenu(ByVal menuName As SalContextMenu, ByVal flags As Int64, ByVal xPos As Int64, ByVal yPos As Int64) As Boolean Implements ISalWindow.TrackPopupMenu
            SalTrace.WriteLine("SalNavigationPane", "TrackPopupMenu", "Method not implemented", TraceLevel.Warning)
        End Function

        Public Function Update() As Boolean Implements ISalWindow.Update
            SalTrace.WriteLine("SalNavigationPane", "Update1", "Method not implemented", TraceLevel.Warning)
        End Function

        Property Visible1() As Boolean Implements ISalWindow.Visible
            Get
                SalTrace.WriteLine("SalNavigationPane", "Visible1", "Method not implemented", TraceLevel.Warning)
            End Get
            Set(ByVal Value As Boolean)
                SalTrace.WriteLine("SalNavigationPane", "Visible1", "Method not implemented", TraceLevel.Warning)
            End Set
        End Property

        Public Function VisWinGetFlags() As Long Implements ISalWindow.VisWinGetFlags
            SalTrace.WriteLine("SalNavigationPane", "VisWinGetFlags", "Method not implemented", TraceLevel.Warning)
        End Function

        Public Function VisWinGetText() As String Implements ISalWindow.VisWinGetText
            SalTrace.WriteLine("SalNavigationPane", "VisWinGetText", "Method not implemented", TraceLevel.Warning)
            Return String.Empty
        End Function

        Public Function VisWinSetFlags(ByVal WinFlags As Int64, ByVal bState As Boolean) As Boolean Implements ISalWindow.VisWinSetFlags
            SalTrace.WriteLine("SalNavigationPane", "VisWinSetFlags", "Method not implemented", TraceLevel.Warning)
        End Function

        Public Function VisWinSetStyle(ByVal Style As Int64, ByVal bState As Boolean) As Boolean Implements ISalWindow.VisWinSetStyle
            SalTrace.WriteLine("SalNavigationPane", "VisWinSetStyle", "Method not implemented", TraceLevel.Warning)
        End Function

        Public Function WindowClassName() As String Implements ISalWindow.WindowClassName
            SalTrace.WriteLine("SalNavigationPane", "WindowClassName", "Method not implemented", TraceLevel.Warning)
            Return String.Empty
        End Function

        Public Function WindowGetProperty(ByVal Name As String, ByRef Value As String) As Boolean Implements ISalWindow.WindowGetProperty
            SalTrace.WriteLine("SalNavigationPane", "WindowGetProperty", "Method not implemented", TraceLevel.Warning)
        End Function
#End Region

#Region "ISalParentWindow Members"
        Public Function GetMDI() As IVarLookupMDI Implements ISalParentWindow.GetMDI
            SalTrace.WriteLine("SalNavigationPane", "GetMDI", "Method not implemented", TraceLevel.Warning)
        End Function

        ''' <summary>
        ''' Embeds a form as a child of this pane and registers it with the parent form's
        ''' messageable controls. A ParentForm that is not a SalManagedForm, or Nothing, makes the
        ''' last step throw. The error is traced, but the form has already been added to Controls by
        ''' then.
        ''' </summary>
        Public Sub AddChildForm(ByVal formWindow As SalForm) Implements ISalParentWindow.AddChildForm
            Try
                ' TopLevel is cleared before the form is added to Controls.
                formWindow.TopLevel = False
                Me.Controls.Add(formWindow)
                CType(ParentForm, SalManagedForm).AddEmbeddedFormToMessageableControls(formWindow, True)
            Catch ex As Exception
                SalTrace.WriteLine("SalNavigationPane", "AddChildForm", ex.Message, TraceLevel.Error)
            End Try
        End Sub

        Public Function FindWindow(ByVal sWindowName As String) As ISalWindow Implements ISalParentWindow.FindWindow
            SalTrace.WriteLine("SalNavigationPane", "FindWindow", "Method not implemented", TraceLevel.Warning)
        End Function

        Public Function GetDefButton() As SalButton Implements ISalParentWindow.GetDefButton
            SalTrace.WriteLine("SalNavigationPane", "GetDefButton", "Method not implemented", TraceLevel.Warning)
        End Function

        ''' <summary>
        ''' Returns the first ISalWindow in the parent form's messageable list, not this pane's own
        ''' cache, whose ControlType shares a bit with TypeMask. It returns Nothing when none
        ''' matches or on a traced error.
        ''' </summary>
        Public Function GetFirstChild(ByVal TypeMask As Long) As ISalWindow Implements ISalParentWindow.GetFirstChild
            Dim msgRecipientColl As List(Of IMessageable)
            Dim msgRecipient As IMessageable
            Dim salWin As ISalWindow

            Try
                msgRecipientColl = CType(ParentForm, SalManagedForm).MessageableControls
                For Each msgRecipient In msgRecipientColl
                    If TypeOf msgRecipient Is ISalWindow Then
                        salWin = DirectCast(msgRecipient, ISalWindow)
                        ' The And result converts to Boolean as nonzero. For example, mask 6
                        ' against type 4 gives 4, a match, while against type 8 it gives 0, no
                        ' match.
                        If (TypeMask And salWin.ControlType) Then
                            Return salWin
                        End If
                    End If
                Next
            Catch ex As Exception
                SalTrace.WriteLine("SalNavigationPane", "GetFirstChild", ex.Message, TraceLevel.Error)
            End Try
            Return Nothing
        End Function

        Public Function GetNextChildHelper(ByVal curChild As ISalWindow, ByVal TypeMask As Long) As ISalWindow Implements ISalParentWindow.GetNextChildHelper
            SalTrace.WriteLine("SalNavigationPane", "GetNextChildHelper", "Method not implemented", TraceLevel.Warning)
        End Function

        ''' <summary>
        ''' Broadcasts to the parent form's whole messageable list rather than to this pane's own
        ''' cache. Unlike SendMsgToChildrenOfContainer, the first failing send stops the loop and
        ''' the result is False.
        ''' </summary>
        Public Function SendMsgToChildren(ByVal MessageNum As Int64, ByVal wParam As Object, ByVal lParam As Object) As Boolean Implements ISalParentWindow.SendMsgToChildren
            Dim msgRecipient As IMessageable
            Dim msgRecipientColl As List(Of IMessageable)

            Try
                msgRecipientColl = CType(ParentForm, SalManagedForm).MessageableControls
                For Each msgRecipient In msgRecipientColl
                    SalWindows.SendMsg(msgRecipient, MessageNum, wParam, lParam)
                Next
                Return True
            Catch ex As Exception
                SalTrace.WriteLine("SalNavigationPane", "SendMsgToChildren", ex.Message, TraceLevel.Error)
                Return False
            End Try
        End Function

        Public Function SetDefButton(ByRef objButton As Wpf.Emulation.IButtonControl) As Boolean Implements ISalParentWindow.SetDefButton
            SalTrace.WriteLine("SalNavigationPane", "SetDefButton", "Method not implemented", TraceLevel.Warning)
        End Function

        Public Function VisWinClearAllEditFlags() As Long Implements ISalParentWindow.VisWinClearAllEditFlags
            SalTrace.WriteLine("SalNavigationPane", "VisWinClearAllEditFlags", "Method not implemented", TraceLevel.Warning)
        End Function

        Public Function VisWinClearAllFields() As Long Implements ISalParentWindow.VisWinClearAllFields
            SalTrace.WriteLine("SalNavigationPane", "VisWinClearAllFields", "Method not implemented", TraceLevel.Warning)
        End Function

        Public Function VisWinGetHandle(ByVal sContext As String, ByVal nWindowType As Int64) As ISalWindow Implements ISalParentWindow.VisWinGetHandle
            SalTrace.WriteLine("SalNavigationPane", "VisWinGetHandle", "Method not implemented", TraceLevel.Warning)
        End Function

        Public Function VisWinIsRequiredFieldNull() As ISalWindow Implements ISalParentWindow.VisWinIsRequiredFieldNull
            SalTrace.WriteLine("SalNavigationPane", "VisWinIsRequiredFieldNull", "Method not implemented", TraceLevel.Warning)
        End Function
#End Region

    End Class
End Namespace
