Imports Elmerio.TD.Runtime.Windows
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Wpf.Emulation

Namespace Flat
    'BeginIgnore
    ''' <summary>
    ''' This class defines FLAT methods that can be applied on windows, hence its name VisWin.
    ''' Other similar classes are VisList and VisDesktop.
    ''' </summary>
    ''' <remarks></remarks>
    Public NotInheritable Class VisWin
        ''' <summary>
        ''' Every member is Shared. Each wrapper has the same shape: a Nothing check, a type check,
        ''' then one call on the cast handle. Both failed checks write a warning and return the
        ''' default of the declared type. That default is False for Boolean, 0 for Long and a null
        ''' reference for object results, so a caller that must tell a failed check from a real
        ''' False, 0 or Nothing has to validate the handle first.
        ''' </summary>
        Private Sub New()
            ' this class should never be instantiated
        End Sub

        ''' <summary>
        ''' Returns True only for a live IControl. A disposed control, or a handle that is not an
        ''' IControl at all, returns False. Only the Nothing case is traced, and it is written at
        ''' Error level under the SalWindow category, unlike the warnings the other members write.
        ''' </summary>
        Public Shared Function VisWinIsWindow(ByVal hWnd As ISalWindow) As Boolean
            ' Checking for Nothing first mainly adds the Error trace entry. Without it, Nothing
            ' would fail the TypeOf test below and still return False, only silently.
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalWindow", "VisWinIsWindow", "Referenced Window is null", TraceLevel.Error)
                Return False
            End If
            If TypeOf (hWnd) Is IControl Then
                ' IsDisposed is read only after the type test, so a handle that is not a control
                ' never reaches this cast.
                Return Not (CType(hWnd, IControl)).IsDisposed
            End If
            Return False
        End Function

        ''' <summary>
        ''' Returns True when hWndParent is found anywhere on the ParentControl chain above
        ''' hWndChild. Grandparents and further ancestors count, not only the direct parent. Either
        ''' argument being Nothing logs a warning and returns False.
        ''' </summary>
        Public Shared Function VisWinIsChild(ByVal hWndParent As ISalWindow, ByVal hWndChild As ISalWindow) As Boolean
            ' hWndParent is checked before hWndChild, so when both are Nothing the log holds a
            ' single warning, and it names hWndParent.
            If hWndParent Is Nothing Then
                SalTrace.WriteLine("VisWin", "VisWinIsChild", "hWndParent is null", TraceLevel.Warning)
                Return False
            End If
            ' This is reached only when hWndParent is set, so a missing child with a valid parent
            ' logs its own warning before returning False.
            If hWndChild Is Nothing Then
                SalTrace.WriteLine("VisWin", "VisWinIsChild", "hWndChild is null", TraceLevel.Warning)
                Return False
            End If
            ' A window is not treated as its own child. Without this line the loop below would
            ' match on its first step and return True.
            If hWndParent Is hWndChild Then Return False
            ' hWndChild must implement IControl. Any other non-null handle throws
            ' InvalidCastException here.
            Dim parent As IControl = CType(hWndChild, IControl)
            ' Matching is by reference identity. The walk stops at the first control whose
            ' ParentControl is Nothing, so it ends even when the parent is never found.
            While Not parent Is Nothing
                ' Is compares references, so the same object seen through IControl and through
                ' ISalWindow matches. The first pass compares hWndChild with itself, which the
                ' identity test above already ruled out, so the earliest possible match is the
                ' direct parent.
                If parent Is hWndParent Then
                    Return True
                End If
                ' Each step climbs one level. For a chain child, then panel, then form, a search
                ' for the form compares child, panel and form in that order and returns True on
                ' the third step.
                parent = parent.ParentControl
            End While
            Return False
        End Function

        Public Shared Function VisTblClearColumnSelection(ByVal win As ISalWindow) As Boolean
            If win Is Nothing Then
                SalTrace.WriteLine("VisWin", "VisTblClearColumnSelection", "win is null", TraceLevel.Warning)
                Return False
            End If

            If Not TypeOf (win) Is ISalGrid Then
                SalTrace.WriteLine("VisWin", "VisTblClearColumnSelection", "win is not a fgrid", TraceLevel.Warning)
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' For a null or non-grid window the result is 0, because Nothing converts to 0 for a Long.
        ''' </summary>
        Public Shared Function VisTblFindDateTime(ByVal win As ISalWindow, ByVal intStartRow As Long, ByVal hWndColumn As ISalWindow, ByVal dtDateTime As Date) As Long
            If win Is Nothing Then
                SalTrace.WriteLine("VisWin", "VisTblClearColumnSelection", "win is null", TraceLevel.Warning)
                Return Nothing
            End If

            If Not TypeOf (win) Is ISalGrid Then
                SalTrace.WriteLine("VisWin", "VisTblClearColumnSelection", "win is not a fgrid", TraceLevel.Warning)
                Return Nothing
            End If

            ' hWndColumn must be a SalColumn or Nothing. CType passes Nothing through as Nothing
            ' and throws InvalidCastException for any other window type.
            Return CType(win, ISalGrid).FindDateTime(intStartRow, CType(hWndColumn, SalColumn), dtDateTime)
        End Function

        ''' <summary>
        ''' Unlike the grid wrappers, this one requires win itself to be a SalColumn, and the title
        ''' is read from win. Both failed checks return CStr(False), which is the text "False", not
        ''' an empty string.
        ''' </summary>
        Public Shared Function VisTblGetColumnTitle(ByVal win As ISalWindow, ByVal hWndColumn As SalColumn) As String
            If win Is Nothing Then
                SalTrace.WriteLine("VisWin", "VisTblClearColumnSelection", "win is null", TraceLevel.Warning)
                Return CStr(False)
            End If

            If Not TypeOf (win) Is SalColumn Then
                SalTrace.WriteLine("VisWin", "VisTblClearColumnSelection", "win is not a fgrid", TraceLevel.Warning)
                Return CStr(False)
            End If

            ' The title is read back from strColTitle after the call. Unless GetColumnTitle writes
            ' to this variable, the method returns Nothing rather than an empty string.
            Dim strColTitle As String = Nothing
            CType(win, SalColumn).GetColumnTitle(strColTitle, 20000)
            Return strColTitle
        End Function

        ''' <summary>
        ''' Builds a Long of style bits from the control's current state. The parameter must be both
        ''' a WPF UIElement and an IControl, because the casts below throw InvalidCastException for
        ''' anything else. Only Nothing is caught, and it returns 0. For a visible, enabled child
        ''' control whose border thickness is nonzero on any side, the result is &amp;H800000 Or
        ''' &amp;H40000000 Or &amp;H10000000 = &amp;H50800000, which is 1350565888.
        ''' </summary>
        Public Shared Function VisWinGetStyle(ByVal obj As ISalWindow) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "VisWinGetStyle", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If

            Dim flags As Long = 0
            Dim fg As Form

            ' GetValue works on any DependencyObject, so a UIElement that is not a WPF Control
            ' still answers, with the property's default value. That default is a zero Thickness,
            ' so such an element gets no WS_BORDER bit.
            Dim val As Object = CType(obj, Global.System.Windows.UIElement).GetValue(Global.System.Windows.Controls.Control.BorderThicknessProperty)
            ' The border bit is set only when the property value comes back as a Thickness and at
            ' least one of its sides is nonzero. Any other value type leaves the bit clear.
            If TypeOf val Is Global.System.Windows.Thickness Then
                Dim th As Global.System.Windows.Thickness = CType(val, Global.System.Windows.Thickness)
                ' The Thickness sides are Doubles. Any nonzero side sets the bit, including a
                ' fractional value such as 0.5 or a negative one.
                If th.Left <> 0 OrElse th.Top <> 0 OrElse th.Right <> 0 OrElse th.Bottom <> 0 Then
                    ' Plain assignment is enough here because flags is still 0. Every later step
                    ' ORs into it, so this step must stay first or it would wipe bits already set.
                    flags = SalWindows.WS_BORDER
                End If
            End If

            ' Exactly one of these two bits is set: WS_CAPTION for a top-level window, WS_CHILD
            ' for anything else.
            If TypeOf obj Is ISalTopLevelWindow Then
                flags = flags Or SalWindows.WS_CAPTION
            Else
                flags = flags Or SalWindows.WS_CHILD
            End If

            ' This second cast runs after the UIElement cast has already succeeded. An object that
            ' is a UIElement but not an IControl therefore still throws InvalidCastException here,
            ' and no flags are returned.
            Dim ctrl As IControl = CType(obj, IControl)
            ' This bit marks a disabled control, so an enabled control leaves it clear.
            If Not ctrl.Enabled Then
                flags = flags Or SalWindows.WS_DISABLED
            End If

            ' These are the Form-only bits. Maximized and minimized are exclusive, so at most one
            ' of WS_MAXIMIZE and WS_MINIMIZE appears. A resizable Form adds WS_MAXIMIZEBOX and
            ' WS_MINIMIZEBOX together, and WS_SYSMENU is added to every Form whatever its state.
            If TypeOf (obj) Is Form Then
                fg = CType(obj, Form)
                ' A Form in its normal window state adds neither bit. For example, a visible,
                ' enabled, resizable, normal Form with no border and no scroll bars gets its
                ' caption-or-child bit plus WS_MAXIMIZEBOX, WS_MINIMIZEBOX, WS_SYSMENU and
                ' WS_VISIBLE.
                If fg.WindowState = FormWindowState.Maximized Then
                    flags = flags Or SalWindows.WS_MAXIMIZE
                ElseIf fg.WindowState = FormWindowState.Minimized Then
                    flags = flags Or SalWindows.WS_MINIMIZE
                End If
                If fg.Resizable Then
                    flags = flags Or SalWindows.WS_MAXIMIZEBOX Or SalWindows.WS_MINIMIZEBOX
                End If
                flags = flags Or SalWindows.WS_SYSMENU

                ' Each scroll bit follows its own Form flag, so a Form that scrolls only
                ' vertically reports WS_VSCROLL alone.
                If fg.HorizontalScroll Then
                    flags = flags Or SalWindows.WS_HSCROLL
                End If
                If fg.VerticalScroll Then
                    flags = flags Or SalWindows.WS_VSCROLL
                End If
            End If
            ' Visibility is read for every control, Form or not, so WS_VISIBLE can appear in any
            ' result.
            If ctrl.Visible Then
                flags = flags Or SalWindows.WS_VISIBLE
            End If
            ' Combo and list boxes always report both scroll bits, whatever their actual scroll
            ' state. These are the same two bits a Form reports for its own scrolling.
            If TypeOf (obj) Is SalComboBox OrElse TypeOf (obj) Is SalListBox Then
                flags = flags Or SalWindows.WS_HSCROLL Or SalWindows.WS_VSCROLL
            End If

            ' The highest bit used is &H40000000, so the OR never reaches the sign bit of the
            ' 64-bit Long.
            Return flags
        End Function

        ''' <summary>
        ''' Positions the control relative to its parent, treating left and top as offsets from the
        ''' area not covered by docked toolbars. Every SalToolbar sibling docked at the top pushes
        ''' the control down by that toolbar's height. Every one docked on the left pushes it right
        ''' by its width. For left 10, top 5 and two top-docked toolbars of height 30 and 24, the
        ''' control ends at Left 10, Top 59. Width and height are applied unchanged.
        ''' </summary>
        Public Shared Function VisWinMove(ByVal obj As ISalWindow, ByVal left As Long, ByVal top As Long, ByVal width As Long, ByVal height As Long) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "VisWinGetStyle", "Object is null", TraceLevel.Warning)
                Return False
            End If
            ' obj must implement IControl. A handle of any other type throws InvalidCastException
            ' here, before anything is moved.
            Dim form As Form = CType(obj, IControl).FindForm()
            ' ctrl is the same object as obj, now typed as IControl. Every position and size
            ' change below goes through this reference.
            Dim ctrl As IControl = CType(obj, IControl)
            ' Left and Top must be assigned before the loop, because the loop adds the toolbar
            ' sizes onto these values with +=. Assigning them after the loop would drop the
            ' offsets.
            ctrl.Left = left
            ctrl.Top = top
            ' A control with no parent gets left and top exactly as given.
            If ctrl.ParentControl IsNot Nothing Then
                ' Every child of the parent is visited in collection order. Only SalToolbar
                ' children change the result, and the order does not matter because the offsets
                ' are simply summed.
                For Each ctl As IControl In ctrl.ParentControl.Controls
                    If TypeOf (ctl) Is SalToolbar Then
                        ' Bottom, Right, Fill and None docking add nothing; only Top and Left
                        ' shift the control. For example, with left 10 and one left-docked toolbar
                        ' of width 40, Left ends at 50.
                        If CType(ctl, SalToolbar).Dock = DockStyle.Top Then
                            ' ctrl is not skipped in this loop. If it is itself a top- or
                            ' left-docked SalToolbar among its parent's Controls, its own current
                            ' height or width is added as well. That is the old size, because
                            ' Width and Height are assigned only after the loop.
                            ctrl.Top += ctl.Height
                        ElseIf CType(ctl, SalToolbar).Dock = DockStyle.Left Then
                            ctrl.Left += ctl.Width
                        End If
                    End If
                Next
            End If
            ' The size is not reduced by the toolbar offsets. A control pushed down by 54 keeps
            ' the height the caller gave, so its bottom edge moves down by 54 as well.
            ctrl.Width = width
            ctrl.Height = height
            ' True is returned for any IControl once the four assignments are done. The method
            ' does not read the position back to confirm it.
            Return True
        End Function

        ''' <summary>
        ''' Only top-level windows can answer. A child control logs a warning and returns False
        ''' rather than reporting its form's state.
        ''' </summary>
        Public Shared Function VisWinIsMinimized(ByVal obj As ISalWindow) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "VisWinIsMinimized", "Object is null", TraceLevel.Warning)
                Return False
            End If
            If Not TypeOf (obj) Is ISalTopLevelWindow Then
                SalTrace.WriteLine("VisWin", "VisWinIsMinimized", "Object is not a top level window", TraceLevel.Warning)
                Return False
            End If
            ' The state comes from the window's own VisWinIsMinimized, so each top-level window
            ' type decides how minimized is determined.
            Return (CType(obj, ISalTopLevelWindow)).VisWinIsMinimized()
        End Function

        ''' <summary>
        ''' This uses the same two checks as VisWinIsMinimized. A child control gets False, which
        ''' reads the same as a top-level window that reports it is not restored.
        ''' </summary>
        Public Shared Function VisWinIsRestored(ByVal obj As ISalWindow) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "VisWinIsRestored", "Object is null", TraceLevel.Warning)
                Return False
            End If
            If Not TypeOf (obj) Is ISalTopLevelWindow Then
                SalTrace.WriteLine("VisWin", "VisWinIsRestored", "Object is not a top level window", TraceLevel.Warning)
                Return False
            End If
            Return (CType(obj, ISalTopLevelWindow).VisWinIsRestored())
        End Function

        ''' <summary>
        ''' This is the third of the state queries. These wrappers only filter the handle and pass
        ''' the question on, so the maximized, minimized and restored answers all come from the
        ''' window itself.
        ''' </summary>
        Public Shared Function VisWinIsMaximized(ByVal obj As ISalWindow) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "VisWinIsMaximized", "Object is null", TraceLevel.Warning)
                Return False
            End If
            If Not TypeOf (obj) Is ISalTopLevelWindow Then
                SalTrace.WriteLine("VisWin", "VisWinIsMaximized", "Object is not a top level window", TraceLevel.Warning)
                Return False
            End If
            Return (CType(obj, ISalTopLevelWindow).VisWinIsMaximized())
        End Function

        Public Shared Function ListAddColor(ByVal obj As ISalWindow, ByVal arg1 As String, ByVal arg2 As Long) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListAddColor", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            ' Any ISalList is accepted here. ListGetColor, ListSetColor and the picture members
            ' require a VisListBox, so an ISalList that is not a VisListBox works with this call
            ' but fails those with a warning.
            If Not TypeOf (obj) Is ISalList Then
                SalTrace.WriteLine("VisWin", "ListAddColor", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            ' The Long from VisListAddColor is returned unchanged. The text and color values are
            ' forwarded without any checks here.
            Return (CType(obj, ISalList)).VisListAddColor(arg1, arg2)
        End Function

        ''' <summary>
        ''' Two overloads exist: this one takes the picture arguments as Object, the next one as
        ''' Integer. Overload resolution picks the Integer version when both arguments are typed as
        ''' Integer, so such callers never reach this one.
        ''' </summary>
        Public Shared Function ListAddPicture(ByVal obj As ISalWindow, ByVal arg1 As String, ByVal arg2 As Object, ByVal arg3 As Object) As Long
            ' arg2 and arg3 reach AddPicture as Object, so any value, including Nothing, passes
            ' this wrapper untouched. Only a VisListBox is accepted, not a bare ISalList.
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListAddPicture", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is VisListBox Then
                SalTrace.WriteLine("VisWin", "ListAddPicture", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, VisListBox)).AddPicture(arg1, arg2, arg3)
        End Function

        ''' <summary>
        ''' Callers with Integer picture arguments land here. The text and both Integers go to the
        ''' Integer-typed AddPicture on the VisListBox, and a list of another type gets 0.
        ''' </summary>
        Public Shared Function ListAddPicture(ByVal obj As ISalWindow, ByVal arg1 As String, ByVal arg2 As Integer, ByVal arg3 As Integer) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListAddPicture", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is VisListBox Then
                SalTrace.WriteLine("VisWin", "ListAddPicture", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, VisListBox)).AddPicture(arg1, arg2, arg3)
        End Function

        ''' <summary>
        ''' Same split between Object and Integer overloads as ListAddPicture.
        ''' </summary>
        Public Shared Function ListAddPictureValue(ByVal obj As ISalWindow, ByVal arg1 As String, ByVal arg2 As Object, ByVal arg3 As Object, ByVal arg4 As Long) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListAddPictureValue", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is VisListBox Then
                SalTrace.WriteLine("VisWin", "ListAddPictureValue", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            ' The result of AddPictureValue is returned. A null or wrong window returns 0 before
            ' anything is added, and arg4 is forwarded as given.
            Return (CType(obj, VisListBox)).AddPictureValue(arg1, arg2, arg3, arg4)
        End Function

        ''' <summary>
        ''' This Integer form sends the same four values to AddPictureValue, with arg2 and arg3
        ''' typed as Integer instead of Object.
        ''' </summary>
        Public Shared Function ListAddPictureValue(ByVal obj As ISalWindow, ByVal arg1 As String, ByVal arg2 As Integer, ByVal arg3 As Integer, ByVal arg4 As Long) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListAddPictureValue", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is VisListBox Then
                SalTrace.WriteLine("VisWin", "ListAddPictureValue", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, VisListBox)).AddPictureValue(arg1, arg2, arg3, arg4)
        End Function

        ''' <summary>
        ''' Like ListAddColor, this accepts any ISalList. The text and the Long go to
        ''' VisListAddValue, and its Long result is returned, or 0 when a check fails.
        ''' </summary>
        Public Shared Function ListAddValue(ByVal obj As ISalWindow, ByVal arg1 As String, ByVal arg2 As Long) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListAddValue", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalList Then
                SalTrace.WriteLine("VisWin", "ListAddValue", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, ISalList)).VisListAddValue(arg1, arg2)
        End Function

        ''' <summary>
        ''' The two ListArrayPopulate overloads differ only in the array type: StringArray here and
        ''' SalArray(Of String) below. Both accept any ISalList. arg1 is not checked for Nothing, so
        ''' that case is left to VisListArrayPopulate.
        ''' </summary>
        Public Shared Function ListArrayPopulate(ByVal obj As ISalWindow, ByVal arg1 As StringArray) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListArrayPopulate", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalList Then
                SalTrace.WriteLine("VisWin", "ListArrayPopulate", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, ISalList)).VisListArrayPopulate(arg1)
        End Function

        ''' <summary>
        ''' This is the SalArray(Of String) form. Its checks, defaults and forwarding are the same
        ''' as in the StringArray overload above.
        ''' </summary>
        Public Shared Function ListArrayPopulate(ByVal obj As ISalWindow, ByVal arg1 As SalArray(Of String)) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListArrayPopulate", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalList Then
                SalTrace.WriteLine("VisWin", "ListArrayPopulate", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, ISalList)).VisListArrayPopulate(arg1)
        End Function

        ''' <summary>
        ''' The return type is Boolean, so both failed checks return False. Otherwise the result of
        ''' the list's VisListClearSelection is returned.
        ''' </summary>
        Public Shared Function ListClearSelection(ByVal obj As ISalWindow) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListClearSelection", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalList Then
                SalTrace.WriteLine("VisWin", "ListClearSelection", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, ISalList)).VisListClearSelection
        End Function

        ''' <summary>
        ''' Tree operations such as collapse, expand, delete, move and promote require a
        ''' SalTreeView. A plain list or combo box logs a warning and gets False or 0.
        ''' </summary>
        Public Shared Function ListCollapse(ByVal obj As ISalWindow, ByVal arg1 As Long) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListCollapse", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is SalTreeView Then
                SalTrace.WriteLine("VisWin", "ListCollapse", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            ' arg1 goes to VisListCollapse unchanged. Which entry it names, and whether a collapse
            ' of an already collapsed entry counts as success, is decided by the tree view.
            Return (CType(obj, SalTreeView)).VisListCollapse(arg1)
        End Function

        ''' <summary>
        ''' Only a SalTreeView is accepted. The Long from VisListDeleteChild is passed back, and 0
        ''' is returned when a check fails.
        ''' </summary>
        Public Shared Function ListDeleteChild(ByVal obj As ISalWindow, ByVal arg1 As Long) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListDeleteChild", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is SalTreeView Then
                SalTrace.WriteLine("VisWin", "ListDeleteChild", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, SalTreeView)).VisListDeleteChild(arg1)
        End Function

        ''' <summary>
        ''' Unlike ListDeleteSelected, this needs a SalTreeView. arg1 is forwarded to
        ''' VisListDeleteDescendents, and 0 is returned when a check fails.
        ''' </summary>
        Public Shared Function ListDeleteDescendents(ByVal obj As ISalWindow, ByVal arg1 As Long) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListDeleteDescendents", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is SalTreeView Then
                SalTrace.WriteLine("VisWin", "ListDeleteDescendents", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, SalTreeView)).VisListDeleteDescendents(arg1)
        End Function

        ''' <summary>
        ''' Any ISalList is accepted, so a plain list box can delete its selection here. Deleting
        ''' children or descendents needs a SalTreeView instead.
        ''' </summary>
        Public Shared Function ListDeleteSelected(ByVal obj As ISalWindow) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListDeleteSelected", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalList Then
                SalTrace.WriteLine("VisWin", "ListDeleteSelected", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, ISalList)).VisListDeleteSelected
        End Function

        ''' <summary>
        ''' arg2 and arg3 are forwarded as Object without checks, in the same shape as ListPromote.
        ''' The Boolean from VisListDemote is returned, or False when a check fails.
        ''' </summary>
        Public Shared Function ListDemote(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As Object, ByVal arg3 As Object) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListDemote", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is SalTreeView Then
                SalTrace.WriteLine("VisWin", "ListDemote", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, SalTreeView)).VisListDemote(arg1, arg2, arg3)
        End Function

        ''' <summary>
        ''' This counterpart of ListCollapse uses the same SalTreeView check and the same False
        ''' default.
        ''' </summary>
        Public Shared Function ListExpand(ByVal obj As ISalWindow, ByVal arg1 As Long) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListExpand", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is SalTreeView Then
                SalTrace.WriteLine("VisWin", "ListExpand", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, SalTreeView)).VisListExpand(arg1)
        End Function

        ''' <summary>
        ''' The checks match ListExpand. How far below arg1 the expansion reaches is up to
        ''' VisListExpandDescendents.
        ''' </summary>
        Public Shared Function ListExpandDescendents(ByVal obj As ISalWindow, ByVal arg1 As Long) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListExpandDescendents", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is SalTreeView Then
                SalTrace.WriteLine("VisWin", "ListExpandDescendents", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, SalTreeView)).VisListExpandDescendents(arg1)
        End Function

        ''' <summary>
        ''' arg1 and the search text go to VisListFindString in that order. A failed check returns
        ''' 0, so if 0 is a valid position in the list, the caller must validate the handle to tell
        ''' the two apart.
        ''' </summary>
        Public Shared Function ListFindString(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As String) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListFindString", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalList Then
                SalTrace.WriteLine("VisWin", "ListFindString", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, ISalList)).VisListFindString(arg1, arg2)
        End Function

        ''' <summary>
        ''' This follows the same pattern as ListFindString but searches by the Long arg2 instead of
        ''' text. 0 from a rejected handle looks the same as a result of 0.
        ''' </summary>
        Public Shared Function ListFindValue(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As Long) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListFindValue", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalList Then
                SalTrace.WriteLine("VisWin", "ListFindValue", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, ISalList)).VisListFindValue(arg1, arg2)
        End Function

        ''' <summary>
        ''' Reading a color needs a VisListBox, although ListAddColor and ListInsertColor accept any
        ''' ISalList. A list that took a color through those calls may still be refused here.
        ''' </summary>
        Public Shared Function ListGetColor(ByVal obj As ISalWindow, ByVal arg1 As Long) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListGetColor", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is VisListBox Then
                SalTrace.WriteLine("VisWin", "ListGetColor", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, VisListBox)).GetColor(arg1)
        End Function

        ''' <summary>
        ''' False covers both a False answer from VisListGetDropDownState and a rejected handle.
        ''' </summary>
        Public Shared Function ListGetDropdownState(ByVal obj As ISalWindow) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListGetDropdownState", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalList Then
                SalTrace.WriteLine("VisWin", "ListGetDropdownState", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, ISalList)).VisListGetDropDownState
        End Function

        ''' <summary>
        ''' arg1 is passed to VisListGetFlags as is. A rejected handle gives 0, which reads as an
        ''' empty flag set.
        ''' </summary>
        Public Shared Function ListGetFlags(ByVal obj As ISalWindow, ByVal arg1 As Long) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListGetFlags", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalList Then
                SalTrace.WriteLine("VisWin", "ListGetFlags", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, ISalList)).VisListGetFlags(arg1)
        End Function

        ''' <summary>
        ''' Apart from the handle there is no argument. The index comes straight from
        ''' VisListGetFocusIndex, and 0 is returned when a check fails.
        ''' </summary>
        Public Shared Function ListGetFocusIndex(ByVal obj As ISalWindow) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListGetFocusIndex", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalList Then
                SalTrace.WriteLine("VisWin", "ListGetFocusIndex", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, ISalList)).VisListGetFocusIndex
        End Function

        ''' <summary>
        ''' The result is a TreeNode, so a failed check gives a null reference rather than the 0
        ''' that ListGetItemHandleAsNumber returns.
        ''' </summary>
        Public Shared Function ListGetItemHandle(ByVal obj As ISalWindow, ByVal arg1 As Long) As TreeNode
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListGetItemHandle", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is SalTreeView Then
                SalTrace.WriteLine("VisWin", "ListGetItemHandle", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, SalTreeView)).VisListGetItemHandle(arg1)
        End Function

        ''' <summary>
        ''' This is the numeric counterpart of ListGetItemHandle, with the same SalTreeView check.
        ''' Its trace entries carry the ListGetItemHandle name, so in the log the two calls look
        ''' alike.
        ''' </summary>
        Public Shared Function ListGetItemHandleAsNumber(ByVal obj As ISalWindow, ByVal arg1 As Long) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListGetItemHandle", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is SalTreeView Then
                SalTrace.WriteLine("VisWin", "ListGetItemHandle", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, SalTreeView)).GetItemHandleAsNumber(arg1)
        End Function

        Public Shared Function ListGetLevel(ByVal arg1 As Long) As Long
            Return Nothing
        End Function

        Public Shared Function ListGetParent(ByVal arg1 As Long) As Long
            Return Nothing
        End Function

        ''' <summary>
        ''' On a failed check arg2 and arg3 keep the caller's values, because the list is never
        ''' called.
        ''' </summary>
        Public Shared Function ListGetPicture(ByVal obj As ISalWindow, ByVal arg1 As Long, ByRef arg2 As Integer, ByRef arg3 As Integer) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListGetPicture", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is VisListBox Then
                SalTrace.WriteLine("VisWin", "ListGetPicture", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, VisListBox)).GetPicture(arg1, arg2, arg3)
        End Function

        ''' <summary>
        ''' This needs a SalTreeView. A Nothing result can come from a rejected handle, so check the
        ''' handle before treating Nothing as an empty tree.
        ''' </summary>
        Public Shared Function ListGetRoot(ByVal obj As ISalWindow) As TreeNode
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListGetRoot", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is SalTreeView Then
                SalTrace.WriteLine("VisWin", "ListGetRoot", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, SalTreeView)).VisListGetRoot()
        End Function

        Public Shared Function ListGetItemText(ByVal arg1 As Long) As String
            Return ""
        End Function

        ''' <summary>
        ''' Text results fall back to String.Empty rather than Nothing when a check fails.
        ''' </summary>
        Public Shared Function ListGetText(ByVal obj As ISalWindow, ByVal arg1 As Long) As String
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListGetText", "Object is null", TraceLevel.Warning)
                Return String.Empty
            End If
            If Not TypeOf (obj) Is ISalList Then
                SalTrace.WriteLine("VisWin", "ListGetText", "Object is not the correct type", TraceLevel.Warning)
                Return String.Empty
            End If
            Return (CType(obj, ISalList)).VisListGetText(arg1)
        End Function

        ''' <summary>
        ''' The Long for arg1 comes from VisListGetValue. A stored value of 0 and a rejected handle
        ''' both return 0.
        ''' </summary>
        Public Shared Function ListGetValue(ByVal obj As ISalWindow, ByVal arg1 As Long) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListGetValue", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalList Then
                SalTrace.WriteLine("VisWin", "ListGetValue", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, ISalList)).VisListGetValue(arg1)
        End Function

        ''' <summary>
        ''' This is the insert form of ListAddColor. The leading Long arg1 comes before the same
        ''' text and Long color, and all three go to VisListInsertColor. Any ISalList is accepted.
        ''' </summary>
        Public Shared Function ListInsertColor(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As String, ByVal arg3 As Long) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListInsertColor", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalList Then
                SalTrace.WriteLine("VisWin", "ListInsertColor", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, ISalList)).VisListInsertColor(arg1, arg2, arg3)
        End Function

        ''' <summary>
        ''' Same split between Object and Integer overloads as ListAddPicture.
        ''' </summary>
        Public Shared Function ListInsertPicture(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As String, ByVal arg3 As Object, ByVal arg4 As Object) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListInsertPicture", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is VisListBox Then
                SalTrace.WriteLine("VisWin", "ListInsertPicture", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, VisListBox)).InsertPicture(arg1, arg2, arg3, arg4)
        End Function

        ''' <summary>
        ''' This Integer form of ListInsertPicture forwards the leading Long arg1, the text and both
        ''' Integers unchanged to InsertPicture.
        ''' </summary>
        Public Shared Function ListInsertPicture(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As String, ByVal arg3 As Integer, ByVal arg4 As Integer) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListInsertPicture", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is VisListBox Then
                SalTrace.WriteLine("VisWin", "ListInsertPicture", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, VisListBox)).InsertPicture(arg1, arg2, arg3, arg4)
        End Function

        Public Shared Function ListInsertPictureValue(ByVal obj As ISalWindow, ByVal arg1 As String, ByVal arg2 As Object, ByVal arg3 As Object, ByVal arg4 As Long) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListInsertPictureValue", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is VisListBox Then
                SalTrace.WriteLine("VisWin", "ListInsertPictureValue", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' This overload takes an extra Integer index, passed first to InsertPictureValue. It
        ''' therefore differs from the Object overload above in its number of parameters, not only
        ''' in its picture types.
        ''' </summary>
        Public Shared Function ListInsertPictureValue(ByVal obj As ISalWindow, ByVal index As Integer, ByVal arg1 As String, ByVal arg2 As Integer, ByVal arg3 As Integer, ByVal arg4 As Long) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListInsertPictureValue", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is VisListBox Then
                SalTrace.WriteLine("VisWin", "ListInsertPictureValue", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, VisListBox)).InsertPictureValue(index, arg1, arg2, arg3, arg4)
        End Function

        ''' <summary>
        ''' This insert counterpart of ListAddValue passes arg1, the text and the Long value to
        ''' VisListInsertValue. Any ISalList is accepted.
        ''' </summary>
        Public Shared Function ListInsertValue(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As String, ByVal arg3 As Long) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListInsertValue", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalList Then
                SalTrace.WriteLine("VisWin", "ListInsertValue", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, ISalList)).VisListInsertValue(arg1, arg2, arg3)
        End Function

        ''' <summary>
        ''' A failed check returns Nothing, not a node.
        ''' </summary>
        Public Shared Function ListLoadChild(ByVal obj As ISalWindow, ByVal arg1 As TreeNode, ByVal arg2 As Object, ByVal arg3 As Object, ByVal arg4 As String, ByVal arg5 As Long, ByVal arg6 As Long) As TreeNode
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListLoadChild", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is SalTreeView Then
                SalTrace.WriteLine("VisWin", "ListLoadChild", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            ' The TreeNode arg1 and the five remaining arguments go to VisListLoadChild unchecked,
            ' and a Nothing arg1 is forwarded as well.
            Return (CType(obj, SalTreeView)).VisListLoadChild(arg1, arg2, arg3, arg4, arg5, arg6)
        End Function

        Public Shared Function ListLoadChildren(ByVal obj As ISalWindow, ByVal arg1 As TreeNode, ByVal arg2 As Object, ByVal arg3 As Object, ByVal arg4 As String, ByVal arg5 As Long, ByVal arg6 As Long) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListLoadChildren", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is SalTreeView Then
                SalTrace.WriteLine("VisWin", "ListLoadChildren", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' The string arg1 is passed to VisListLoadOutLine as is. A rejected handle returns 0
        ''' before the tree view is called at all.
        ''' </summary>
        Public Shared Function ListLoadOutline(ByVal obj As ISalWindow, ByVal arg1 As String) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListLoadOutline", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is SalTreeView Then
                SalTrace.WriteLine("VisWin", "ListLoadOutline", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, SalTreeView)).VisListLoadOutLine(arg1)
        End Function

        ''' <summary>
        ''' The Boolean comes from the tree view's MoveDown. A rejected handle gives False, which
        ''' looks the same as a False from MoveDown.
        ''' </summary>
        Public Shared Function ListMoveDown(ByVal obj As ISalWindow, ByVal arg1 As Long) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListMoveDown", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is SalTreeView Then
                SalTrace.WriteLine("VisWin", "ListMoveDown", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Dim handle As SalTreeView = CType(obj, SalTreeView)
            Return handle.MoveDown(arg1)
        End Function

        ''' <summary>
        ''' This mirrors ListMoveDown, with the same SalTreeView check and the same False default.
        ''' </summary>
        Public Shared Function ListMoveUp(ByVal obj As ISalWindow, ByVal arg1 As Long) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListMoveUp", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is SalTreeView Then
                SalTrace.WriteLine("VisWin", "ListMoveUp", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Dim handle As SalTreeView = CType(obj, SalTreeView)
            Return handle.MoveUp(arg1)
        End Function

        ''' <summary>
        ''' The argument shape is the same as ListDemote. arg2 and arg3 go on as Object, and the
        ''' Boolean from VisListPromote is returned.
        ''' </summary>
        Public Shared Function ListPromote(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As Object, ByVal arg3 As Object) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListPromote", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is SalTreeView Then
                SalTrace.WriteLine("VisWin", "ListPromote", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Dim handle As SalTreeView = CType(obj, SalTreeView)
            Return handle.VisListPromote(arg1, arg2, arg3)
        End Function

        ''' <summary>
        ''' Any ISalList can be scrolled. arg1 is passed to VisListScroll and its Long result is
        ''' returned, or 0 when a check fails.
        ''' </summary>
        Public Shared Function ListScroll(ByVal obj As ISalWindow, ByVal arg1 As Long) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListScroll", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalList Then
                SalTrace.WriteLine("VisWin", "ListScroll", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, ISalList)).VisListScroll(arg1)
        End Function

        ''' <summary>
        ''' Like ListGetColor, this needs a VisListBox, so the getter and setter accept the same set
        ''' of lists. arg1 and the color go to SetColor.
        ''' </summary>
        Public Shared Function ListSetColor(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As Long) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListSetColor", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is VisListBox Then
                SalTrace.WriteLine("VisWin", "ListSetColor", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, VisListBox)).SetColor(arg1, arg2)
        End Function

        ''' <summary>
        ''' This is the setter paired with ListGetFocusIndex. Both accept any ISalList, and 0 is
        ''' returned when a check fails.
        ''' </summary>
        Public Shared Function ListSetFocusIndex(ByVal obj As ISalWindow, ByVal arg1 As Long) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListSetFocusIndex", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalList Then
                SalTrace.WriteLine("VisWin", "ListSetFocusIndex", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, ISalList)).VisListSetFocusIndex(arg1)
        End Function

        ''' <summary>
        ''' Indenting applies only to a SalTreeView. The Long arg1 is forwarded, and False is
        ''' returned when a check fails.
        ''' </summary>
        Public Shared Function ListSetIndent(ByVal obj As ISalWindow, ByVal arg1 As Long) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListSetIndent", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is SalTreeView Then
                SalTrace.WriteLine("VisWin", "ListSetIndent", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, SalTreeView)).VisListSetIndent(arg1)
        End Function

        ''' <summary>
        ''' This takes a TreeNode directly rather than a numeric handle. As far as this wrapper is
        ''' concerned, arg1 may be Nothing; the tree view decides what that means.
        ''' </summary>
        Public Shared Function ListSetItemData(ByVal obj As ISalWindow, ByVal arg1 As TreeNode, ByVal arg2 As String, ByVal arg3 As Long, ByVal arg4 As Long) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListSetItemData", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is SalTreeView Then
                SalTrace.WriteLine("VisWin", "ListSetItemData", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, SalTreeView)).VisListSetItemData(arg1, arg2, arg3, arg4)
        End Function

        ''' <summary>
        ''' The Boolean arg1 goes to SetOutlineRedraw. A caller that turns redraw off and later
        ''' passes a rejected handle to turn it back on gets False and only a warning in the log.
        ''' </summary>
        Public Shared Function ListSetOutlineRedraw(ByVal obj As ISalWindow, ByVal arg1 As Boolean) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListSetOutlineRedraw", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is SalTreeView Then
                SalTrace.WriteLine("VisWin", "ListSetOutlineRedraw", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, SalTreeView)).SetOutlineRedraw(arg1)
        End Function

        ''' <summary>
        ''' Unlike add and insert, there is only an Integer overload here. The picture arguments
        ''' must be convertible to Integer at the call site.
        ''' </summary>
        Public Shared Function ListSetPicture(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As Integer, ByVal arg3 As Integer) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListSetPicture", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is VisListBox Then
                SalTrace.WriteLine("VisWin", "ListSetPicture", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, VisListBox)).SetPicture(arg1, arg2, arg3)
        End Function

        ''' <summary>
        ''' Only a VisListBox is accepted. arg1 goes to Set_Style, and its result is returned as the
        ''' Boolean.
        ''' </summary>
        Public Shared Function ListSetStyle(ByVal obj As ISalWindow, ByVal arg1 As Long) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListSetStyle", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is VisListBox Then
                SalTrace.WriteLine("VisWin", "ListSetStyle", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, VisListBox)).Set_Style(arg1)
        End Function

        ''' <summary>
        ''' Any ISalList is accepted. arg1 and the new text go to VisListSetText, and its Long
        ''' result is returned.
        ''' </summary>
        Public Shared Function ListSetText(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As String) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListSetText", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalList Then
                SalTrace.WriteLine("VisWin", "ListSetText", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, ISalList)).VisListSetText(arg1, arg2)
        End Function

        ''' <summary>
        ''' This is the setter paired with ListGetValue. Both accept any ISalList and return 0 when
        ''' a check fails.
        ''' </summary>
        Public Shared Function ListSetValue(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As Long) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListSetValue", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalList Then
                SalTrace.WriteLine("VisWin", "ListSetValue", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, ISalList)).VisListSetValue(arg1, arg2)
        End Function

        ''' <summary>
        ''' Only a SalTreeView is accepted. The Long arg1 goes to VisListShowOutline, and False is
        ''' returned when a check fails.
        ''' </summary>
        Public Shared Function ListShowOutline(ByVal obj As ISalWindow, ByVal arg1 As Long) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "ListShowOutline", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is SalTreeView Then
                SalTrace.WriteLine("VisWin", "ListShowOutline", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, SalTreeView)).VisListShowOutline(arg1)
        End Function

        ''' <summary>
        ''' The table wrappers from here on accept any ISalGrid. arg1 and arg2 go to VisTblAllRows
        ''' in order, and False is returned when a check fails.
        ''' </summary>
        Public Shared Function TblAllRows(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As Long) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "TblAllRows", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalGrid Then
                SalTrace.WriteLine("VisWin", "TblAllRows", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, ISalGrid)).VisTblAllRows(arg1, arg2)
        End Function

        ''' <summary>
        ''' The Boolean comes from VisTblAutoSizeColumn. False is returned when obj is null or not a
        ''' grid.
        ''' </summary>
        Public Shared Function TblAutoSizeColumn(ByVal obj As ISalWindow, ByVal arg1 As ISalWindow) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "TblAutoSizeColumn", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalGrid Then
                SalTrace.WriteLine("VisWin", "TblAutoSizeColumn", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            ' arg1 must be a SalColumn or Nothing. Any other window type makes the cast throw.
            Return (CType(obj, ISalGrid)).VisTblAutoSizeColumn(CType(arg1, SalColumn))
        End Function

        ''' <summary>
        ''' arg3 is the Decimal search value. The grid's Long result is returned, or 0 when obj is
        ''' null or not a grid.
        ''' </summary>
        Public Shared Function TblFindNumber(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As ISalWindow, ByVal arg3 As Decimal) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "TblFindNumber", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalGrid Then
                SalTrace.WriteLine("VisWin", "TblFindNumber", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            ' arg2 must be a SalColumn or Nothing. Any other window type throws
            ' InvalidCastException in the cast.
            Return (CType(obj, ISalGrid)).VisTblFindNumber(arg1, CType(arg2, SalColumn), arg3)
        End Function

        Public Shared Function TblFindString(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As ISalWindow, ByVal arg3 As String) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "TblFindString", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalGrid Then
                SalTrace.WriteLine("VisWin", "TblFindString", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            ' Unlike TblFindNumber, the column argument is checked before the cast. Nothing is
            ' passed on as no column. A window that is not a column logs a warning and returns 0
            ' without searching the grid.
            Dim scol As SalColumn = Nothing
            ' Nothing is forwarded as no column rather than rejected, so a search with no column
            ' reaches the grid.
            If arg2 Is Nothing Then
                scol = Nothing
            ElseIf TypeOf (arg2) Is SalColumn Then
                scol = CType(arg2, SalColumn)
            Else
                SalTrace.WriteLine("VisWin", "TblFindString", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If

            Return (CType(obj, ISalGrid)).VisTblFindString(arg1, scol, arg3)
        End Function

        Public Shared Function TblGetCell(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As ISalWindow) As String
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "TblGetCell", "Object is null", TraceLevel.Warning)
                Return String.Empty
            End If
            If Not TypeOf (obj) Is ISalGrid Then
                SalTrace.WriteLine("VisWin", "TblGetCell", "Object is not the correct type", TraceLevel.Warning)
                Return String.Empty
            End If
            ' Column resolution matches TblFindString: Nothing is forwarded, a SalColumn is cast,
            ' and any other window stops here before the grid is read.
            Dim scol As SalColumn = Nothing
            If arg2 Is Nothing Then
                scol = Nothing
            ElseIf TypeOf (arg2) Is SalColumn Then
                scol = CType(arg2, SalColumn)
            Else
                ' A wrong column type returns CStr(0L), which is the text "0". A null or non-grid
                ' window returns an empty string instead.
                SalTrace.WriteLine("VisWin", "TblFindString", "Object is not the correct type", TraceLevel.Warning)
                Return CStr(0L)
            End If

            Return (CType(obj, ISalGrid)).VisTblGetCell(arg1, scol)
        End Function

        Public Shared Function VisSendMsgString(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As Long, ByVal msg As String) As Long
            Return -1
        End Function

        ''' <summary>
        ''' arg1 and arg2 go to VisTblSetRowColor. The Ex form below takes one more Long.
        ''' </summary>
        Public Shared Function TblSetRowColor(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As Long) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "TblSetRowColor", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalGrid Then
                SalTrace.WriteLine("VisWin", "TblSetRowColor", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, ISalGrid)).VisTblSetRowColor(arg1, arg2)
        End Function

        ''' <summary>
        ''' This extended form passes a third Long to VisTblSetRowColorEx. Its trace entries use the
        ''' TblSetRowColor name, so the log does not tell the two apart.
        ''' </summary>
        Public Shared Function TblSetRowColorEx(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As Long, ByVal arg3 As Long) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "TblSetRowColor", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalGrid Then
                SalTrace.WriteLine("VisWin", "TblSetRowColor", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, ISalGrid)).VisTblSetRowColorEx(arg1, arg2, arg3)
        End Function

        ''' <summary>
        ''' When either check fails, arg2 and arg3 keep the values the caller passed, because the
        ''' method returns before the grid is called.
        ''' </summary>
        Public Shared Function TblGetRowColor(ByVal obj As ISalWindow, ByVal arg1 As Long, ByRef arg2 As Long, ByRef arg3 As Long) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "TblGetRowColor", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalGrid Then
                SalTrace.WriteLine("VisWin", "TblGetRowColor", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            ' The caller's values for arg2 and arg3 are updated only if VisTblGetRowColor also
            ' takes them ByRef, because VB passes the reference through only to a ByRef parameter.
            Return (CType(obj, ISalGrid)).VisTblGetRowColor(arg1, arg2, arg3)
        End Function

        ''' <summary>
        ''' This takes the same three Longs as TblSetRowColorEx and forwards them to
        ''' VisTblSetRowHdrColor.
        ''' </summary>
        Public Shared Function TblSetRowHdrColor(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As Long, ByVal arg3 As Long) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "TblSetRowHdrColor", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalGrid Then
                SalTrace.WriteLine("VisWin", "TblSetRowHdrColor", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, ISalGrid)).VisTblSetRowHdrColor(arg1, arg2, arg3)
        End Function

        ''' <summary>
        ''' On a failed check the ByRef color arguments are left unchanged.
        ''' </summary>
        Public Shared Function TblGetRowHdrColor(ByVal obj As ISalWindow, ByVal arg1 As Long, ByRef arg2 As Long, ByRef arg3 As Long) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "TblGetRowHdrColor", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalGrid Then
                SalTrace.WriteLine("VisWin", "TblGetRowHdrColor", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            ' As with TblGetRowColor, the caller sees new values only through ByRef parameters on
            ' VisTblGetRowHdrColor.
            Return (CType(obj, ISalGrid)).VisTblGetRowHdrColor(arg1, arg2, arg3)
        End Function

        ''' <summary>
        ''' arg1 and arg2 go to VisTblSetRowFont. TblGetRowFont below is the matching getter.
        ''' </summary>
        Public Shared Function TblSetRowFont(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As Long) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "TblSetRowFont", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalGrid Then
                SalTrace.WriteLine("VisWin", "TblSetRowFont", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, ISalGrid)).VisTblSetRowFont(arg1, arg2)
        End Function

        ''' <summary>
        ''' A font value of 0 from the grid cannot be told apart from a rejected handle.
        ''' </summary>
        Public Shared Function TblGetRowFont(ByVal obj As ISalWindow, ByVal arg1 As Long) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "TblGetRowFont", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalGrid Then
                SalTrace.WriteLine("VisWin", "TblGetRowFont", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, ISalGrid)).VisTblGetRowFont(arg1)
        End Function

        ''' <summary>
        ''' This column form of the color setters forwards three Longs unchanged to
        ''' VisTblSetColColor.
        ''' </summary>
        Public Shared Function TblSetColColor(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As Long, ByVal arg3 As Long) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "TblSetColColor", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalGrid Then
                SalTrace.WriteLine("VisWin", "TblSetColColor", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, ISalGrid)).VisTblSetColColor(arg1, arg2, arg3)
        End Function

        ''' <summary>
        ''' On a failed check arg2 and arg3 keep the caller's values.
        ''' </summary>
        Public Shared Function TblGetColColor(ByVal obj As ISalWindow, ByVal arg1 As Long, ByRef arg2 As Long, ByRef arg3 As Long) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "TblGetColColor", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalGrid Then
                SalTrace.WriteLine("VisWin", "TblGetColColor", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, ISalGrid)).VisTblGetColColor(arg1, arg2, arg3)
        End Function

        ''' <summary>
        ''' This setter for column headers has TblGetColHdrColor below as its getter, and both use
        ''' the same ISalGrid check.
        ''' </summary>
        Public Shared Function TblSetColHdrColor(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As Long, ByVal arg3 As Long) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "TblSetColHdrColor", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalGrid Then
                SalTrace.WriteLine("VisWin", "TblSetColHdrColor", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, ISalGrid)).VisTblSetColHdrColor(arg1, arg2, arg3)
        End Function

        ''' <summary>
        ''' arg2 and arg3 keep their values when a check fails, as with the other ByRef color
        ''' getters.
        ''' </summary>
        Public Shared Function TblGetColHdrColor(ByVal obj As ISalWindow, ByVal arg1 As Long, ByRef arg2 As Long, ByRef arg3 As Long) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "TblGetColHdrColor", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalGrid Then
                SalTrace.WriteLine("VisWin", "TblGetColHdrColor", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, ISalGrid)).VisTblGetColHdrColor(arg1, arg2, arg3)
        End Function

        ''' <summary>
        ''' Four Longs go to VisTblSetCellColor in order. The matching getter takes the first two by
        ''' value and returns the last two by reference.
        ''' </summary>
        Public Shared Function TblSetCellColor(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As Long, ByVal arg3 As Long, ByVal arg4 As Long) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "TblSetCellColor", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalGrid Then
                SalTrace.WriteLine("VisWin", "TblSetCellColor", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, ISalGrid)).VisTblSetCellColor(arg1, arg2, arg3, arg4)
        End Function

        ''' <summary>
        ''' On a failed check arg3 and arg4 keep the caller's values.
        ''' </summary>
        Public Shared Function TblGetCellColor(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As Long, ByRef arg3 As Long, ByRef arg4 As Long) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "TblGetCellColor", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalGrid Then
                SalTrace.WriteLine("VisWin", "TblGetCellColor", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, ISalGrid)).VisTblGetCellColor(arg1, arg2, arg3, arg4)
        End Function

        ''' <summary>
        ''' Three Longs are forwarded. TblGetCellFont takes the first two and returns the font as a
        ''' Long.
        ''' </summary>
        Public Shared Function TblSetCellFont(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As Long, ByVal arg3 As Long) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "TblSetCellFont", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalGrid Then
                SalTrace.WriteLine("VisWin", "TblSetCellFont", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, ISalGrid)).VisTblSetCellFont(arg1, arg2, arg3)
        End Function

        ''' <summary>
        ''' A font value of 0 and a rejected handle both return 0.
        ''' </summary>
        Public Shared Function TblGetCellFont(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As Long) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "TblGetCellFont", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalGrid Then
                SalTrace.WriteLine("VisWin", "TblGetCellFont", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, ISalGrid)).VisTblGetCellFont(arg1, arg2)
        End Function

        ''' <summary>
        ''' arg2 is Object, so any picture value, including Nothing, reaches VisTblSetRowPicture
        ''' unchecked.
        ''' </summary>
        Public Shared Function TblSetRowPicture(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As Object) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "TblSetRowPicture", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalGrid Then
                SalTrace.WriteLine("VisWin", "TblSetRowPicture", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, ISalGrid)).VisTblSetRowPicture(arg1, arg2)
        End Function

        ''' <summary>
        ''' Operations on all fields require a parent window. A child control is rejected with a
        ''' warning and gets 0.
        ''' </summary>
        Public Shared Function WinClearAllEditFlags(ByVal obj As ISalWindow) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "WinClearAllEditFlags", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalParentWindow Then
                SalTrace.WriteLine("VisWin", "WinClearAllEditFlags", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, ISalParentWindow)).VisWinClearAllEditFlags
        End Function

        ''' <summary>
        ''' This uses the same ISalParentWindow check as WinClearAllEditFlags. A child control is
        ''' rejected and gets 0.
        ''' </summary>
        Public Shared Function WinClearAllFields(ByVal obj As ISalWindow) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "WinClearAllFields", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalParentWindow Then
                SalTrace.WriteLine("VisWin", "WinClearAllFields", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, ISalParentWindow)).VisWinClearAllFields
        End Function

        ''' <summary>
        ''' There is no type check. Every ISalWindow answers VisWinGetFlags itself, so only Nothing
        ''' is rejected.
        ''' </summary>
        Public Shared Function WinGetFlags(ByVal obj As ISalWindow) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "WinGetFlags", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            Return obj.VisWinGetFlags
        End Function

        ''' <summary>
        ''' Returns Nothing for a null window or one that is not a parent window, so check the
        ''' result before use.
        ''' </summary>
        Public Shared Function WinGetHandle(ByVal obj As ISalWindow, ByVal arg1 As String, ByVal arg2 As Long) As ISalWindow
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "WinGetHandle", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalParentWindow Then
                SalTrace.WriteLine("VisWin", "WinGetHandle", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If

            ' arg1 and arg2 go unchanged to the parent window's VisWinGetHandle, which does the
            ' search.
            Return (CType(obj, ISalParentWindow)).VisWinGetHandle(arg1, arg2)
        End Function

        ''' <summary>
        ''' Any non-null window is asked for its own text. Only Nothing gives an empty string.
        ''' </summary>
        Public Shared Function WinGetText(ByVal obj As ISalWindow) As String
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "WinGetText", "Object is null", TraceLevel.Warning)
                Return String.Empty
            End If
            Return obj.VisWinGetText
        End Function

        ''' <summary>
        ''' Same checks and result as VisWinIsMinimized. Only the trace texts differ.
        ''' </summary>
        Public Shared Function WinIsMinimized(ByVal obj As ISalWindow) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "WinIsMinimized", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalTopLevelWindow Then
                SalTrace.WriteLine("VisWin", "WinIsMinimized", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return (CType(obj, ISalTopLevelWindow)).VisWinIsMinimized
        End Function

        ''' <summary>
        ''' Returns Nothing when obj is null or not a parent window.
        ''' </summary>
        Public Shared Function WinIsRequiredFieldNull(ByVal obj As ISalWindow) As ISalWindow
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "WinIsRequiredFieldNull", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalParentWindow Then
                SalTrace.WriteLine("VisWin", "WinIsRequiredFieldNull", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return CType(obj, ISalParentWindow).VisWinIsRequiredFieldNull
        End Function

        ''' <summary>
        ''' As with WinGetFlags, any non-null window is accepted.
        ''' </summary>
        Public Shared Function WinSetFlags(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As Boolean) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "WinSetFlags", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            Return obj.VisWinSetFlags(arg1, arg2)
        End Function

        ''' <summary>
        ''' Only a SalProgressBar accepts the meter value. Any other window logs a warning and
        ''' returns 0.
        ''' </summary>
        Public Shared Function WinSetMeter(ByVal obj As ISalWindow, ByVal arg1 As Long) As Long
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "WinSetMeter", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is SalProgressBar Then
                SalTrace.WriteLine("VisWin", "WinSetMeter", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            ' arg1 is passed to SetProgress as given, with no range check here.
            Return (CType(obj, SalProgressBar)).SetProgress(arg1)
        End Function

        ''' <summary>
        ''' Any non-null window handles the style change itself. Only Nothing is rejected.
        ''' </summary>
        Public Shared Function WinSetStyle(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As Boolean) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "WinSetStyle", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            Return obj.VisWinSetStyle(arg1, arg2)
        End Function

        ''' <summary>
        ''' arg1 is cast to ISalControl. Nothing passes through, and a window that is not a control
        ''' throws InvalidCastException.
        ''' </summary>
        Public Shared Function WinSetTabOrder(ByVal obj As ISalWindow, ByVal arg1 As ISalWindow) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "WinSetTabOrder", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            ' This requires an ISalControl, a narrower test than WinGetFlags, WinSetFlags or
            ' WinSetStyle apply.
            If Not TypeOf (obj) Is ISalControl Then
                SalTrace.WriteLine("VisWin", "WinSetTabOrder", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            Return CType(obj, ISalControl).VisWinSetTabOrder(CType(arg1, ISalControl))
        End Function

        ''' <summary>
        ''' Only top-level windows can be shown through this call. Anything else logs a warning and
        ''' returns False.
        ''' </summary>
        Public Shared Function WinShow(ByVal obj As ISalWindow, ByVal arg1 As Long) As Boolean
            If obj Is Nothing Then
                SalTrace.WriteLine("VisWin", "WinShow", "Object is null", TraceLevel.Warning)
                Return Nothing
            End If
            If Not TypeOf (obj) Is ISalTopLevelWindow Then
                SalTrace.WriteLine("VisWin", "WinShow", "Object is not the correct type", TraceLevel.Warning)
                Return Nothing
            End If
            ' arg1 goes to VisWinShow unchanged, and the window's own result is returned.
            Return CType(obj, ISalTopLevelWindow).VisWinShow(arg1)
        End Function
    End Class
    'EndIgnore
End Namespace
