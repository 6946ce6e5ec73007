Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows
Partial Public Class SalManagedForm
    Implements ISalTopLevelWindow

    ''' <summary>
    ''' CursorSet, CursorSetFile and CursorClear pass these three cursors together to
    ''' SalControlWindow.SetCursor, along with the type code of the call.
    ''' </summary>
    Protected m_NormalCursor As System.Windows.Input.Cursor
    Protected m_DragCursor As System.Windows.Input.Cursor
    Protected m_NoDragCursor As System.Windows.Input.Cursor
    ''' <summary>
    ''' WindowGetProperty looks names up in this collection through SalWindows.GetSalProperty.
    ''' </summary>
    Private m_SalProperties As SalPropertyCollection
    ''' <summary>
    ''' VisWinSetFlags replaces this word with the value that SalControlWindow.VisWinSetFlags
    ''' computes from the old word, the bits and bState. VisWinGetFlags returns it unchanged.
    ''' </summary>
    Private m_VisWinFlags As Long

#Region "ISalWindow"

    ''' <summary>
    ''' The window a class instance of the program stands for (its SAL root): when set, it gives
    ''' the parent form and the class name.
    ''' </summary>
    Private m_AltRoot As ISalWindow

    ''' <summary>
    ''' WindowClassName is the only method in this file that reads m_AltRoot. While it is set, the
    ''' class name comes from the root's type instead of this form's.
    ''' </summary>
    Protected Sub SetAltRoot(ByVal newRoot As ISalWindow)
        m_AltRoot = newRoot
    End Sub

    ''' <summary>
    ''' A form is its own parent form.
    ''' </summary>
    Private ReadOnly Property ISalWindow_ParentForm() As ISalParentWindow Implements ISalWindow.ParentForm
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' The tests run in order, so a form that is both an MDI container and a dialog reports
    ''' TYPE_MDIWindow. VisWinGetHandle and GetFirstChildOfContainer compare this value against type
    ''' masks with a bitwise And.
    ''' </summary>
    Public Overridable ReadOnly Property ControlType() As Long Implements ISalWindow.ControlType
        Get
            If Me.IsMdiContainer Then Return SalWindows.TYPE_MDIWindow
            If Me.IsDialog Then Return SalWindows.TYPE_DialogBox
            Return SalWindows.TYPE_FormWindow
        End Get
    End Property

    Private Property ISalWindow_Visible() As Boolean Implements ISalWindow.Visible
        Get
            Return Me.Visible
        End Get
        Set(ByVal value As Boolean)
            Me.Visible = value
        End Set
    End Property

    Private Property ISalWindow_Text() As String Implements ISalWindow.Text
        Get
            Return Me.Text
        End Get
        Set(ByVal value As String)
            Me.Text = value
        End Set
    End Property

    Private Sub ISalWindow_OnTick(ByVal sender As Object, ByVal e As System.EventArgs) Implements ISalWindow.OnTick
        ' The form and the timer that raised the tick both go to the shared
        ' SalControlWindow.OnTick.
        SalControlWindow.OnTick(Me, sender)
    End Sub

    Public Function BringWindowToTop() As Boolean Implements ISalWindow.BringWindowToTop
        ' Activating the form is the whole effect, so this call and PutFocus do the same thing and
        ' both report True.
        MyBase.Activate()
        Return True
    End Function

    ''' <summary>
    ''' Centres the form on the work area of the screen.
    ''' </summary>
    Public Function Center() As Boolean Implements ISalWindow.Center
        ' A 1920 by 1040 work area with an 800 by 600 form gives Left 560 and Top 220.
        Me.Left = (SystemParameters.WorkArea.Width - Me.Width) / 2
        Me.Top = (SystemParameters.WorkArea.Height - Me.Height) / 2
        Return True
    End Function

    Private Function ISalWindow_Invalidate() As Boolean Implements ISalWindow.Invalidate
        ' InvalidateVisual only schedules a redraw. Update, below, forces a layout pass now
        ' instead.
        Me.InvalidateVisual()
        Return True
    End Function

    Private Function ISalWindow_Update() As Boolean Implements ISalWindow.Update
        Me.UpdateLayout()
        Return True
    End Function

    Public Function PutFocus() As Boolean Implements ISalWindow.PutFocus
        MyBase.Activate()
        Return True
    End Function

    Public Function GetState() As Long Implements ISalWindow.GetState
        Return SalControlWindow.GetState(Me)
    End Function

    Public Function GetItemName(ByRef strItemName As String) As Boolean Implements ISalWindow.GetItemName
        ' The constructors set Name to the class's type name, so every instance of a class reports
        ' the same item name unless Name is changed.
        strItemName = Me.Name
        Return True
    End Function

    Public Function GetText(ByRef strText As String, ByVal Length As Long) As Long Implements ISalWindow.GetText
        ' The caption and the length limit go to SalControlWindow.GetText, which fills strText and
        ' gives the count.
        Return SalControlWindow.GetText(Me.Text, strText, Length)
    End Function

    ''' <summary>
    ''' A top-level form has no siblings to walk.
    ''' </summary>
    Public Function GetNextChild(ByVal lngTypeMask As Long) As ISalWindow Implements ISalWindow.GetNextChild
        Return Nothing
    End Function

    Public Function WindowClassName() As String Implements ISalWindow.WindowClassName
        ' With no alternate root, the runtime type is used, so a derived form reports its own
        ' class name rather than SalManagedForm.
        Return If(m_AltRoot Is Nothing, Me, m_AltRoot).GetType().Name
    End Function

    Public Function WindowGetProperty(ByVal Name As String, ByRef Value As String) As Boolean Implements ISalWindow.WindowGetProperty
        Return SalWindows.GetSalProperty(m_SalProperties, Name, Value)
    End Function

    Public Function GetLocation(ByRef X As SalDecimal, ByRef Y As SalDecimal) As Boolean Implements ISalWindow.GetLocation
        Return SalControlWindow.GetLocation(Me, X, Y)
    End Function

    Public Function MoveObject(ByVal X As Decimal, ByVal Y As Decimal) As Boolean Implements ISalWindow.MoveObject
        Return SalControlWindow.MoveObject(Me, X, Y)
    End Function

    Public Function GetSize(ByRef Width As SalDecimal, ByRef Height As SalDecimal) As Boolean Implements ISalWindow.GetSize
        Return SalControlWindow.GetSize(Me, Width, Height)
    End Function

    Public Function FormUnitsToPixels(ByVal FormUnits As Decimal, ByVal bVertical As Boolean) As Long Implements ISalWindow.FormUnitsToPixels
        Return SalWindows.FormUnitsToPixels(FormUnits, bVertical, Me)
    End Function

    Public Function PixelsToFormUnits(ByVal NumPixels As Long, ByVal bVertical As Boolean) As Decimal Implements ISalWindow.PixelsToFormUnits
        Return SalWindows.PixelsToFormUnits(NumPixels, bVertical, Me)
    End Function

    Public Function CursorSet(ByVal curResource As Object, ByVal lngType As Long) As Boolean Implements ISalWindow.CursorSet
        Dim crs As System.Windows.Input.Cursor = SalControlWindow.ToCursor(curResource)
        ' A resource that SalControlWindow.ToCursor cannot turn into a cursor returns False before
        ' any stored cursor is touched.
        If crs Is Nothing Then Return False
        Return SalControlWindow.SetCursor(Me, crs, lngType, m_NormalCursor, m_DragCursor, m_NoDragCursor)
    End Function

    Public Function CursorSetFile(ByVal sFile As String, ByVal lngType As Long) As Boolean Implements ISalWindow.CursorSetFile
        Dim crs As System.Windows.Input.Cursor = SalControlWindow.ToCursor(sFile)
        If crs Is Nothing Then Return False
        Return SalControlWindow.SetCursor(Me, crs, lngType, m_NormalCursor, m_DragCursor, m_NoDragCursor)
    End Function

    Public Function CursorClear(ByVal lngType As Long) As Boolean Implements ISalWindow.CursorClear
        ' Passing Nothing as the cursor clears the cursor of the given type.
        Return SalControlWindow.SetCursor(Me, Nothing, lngType, m_NormalCursor, m_DragCursor, m_NoDragCursor)
    End Function

    Public Function FontSet(ByVal FontName As String, ByVal Size As Long, ByVal EnhancementFlags As Long) As Boolean Implements ISalWindow.FontSet
        Return SalControlWindow.FontSet(Me, FontName, Size, EnhancementFlags)
    End Function

    Public Function FontGet(ByRef FontName As String, ByRef Size As SalLong, ByRef EnhancementFlags As SalLong) As Boolean Implements ISalWindow.FontGet
        Return SalControlWindow.FontGet(Me, FontName, Size, EnhancementFlags)
    End Function

    Public Function FontGet(ByRef FontName As String, ByRef Size As SalDecimal, ByRef EnhancementFlags As SalLong) As Boolean Implements ISalWindow.FontGet
        Dim longSize As SalLong
        ' The shared helper works only in SalLong. These overloads convert its results to
        ' SalDecimal after the call, and they do so even when it returns False.
        Dim result As Boolean = SalControlWindow.FontGet(Me, FontName, longSize, EnhancementFlags)
        Size = longSize.ToSalDecimal()
        Return result
    End Function

    Public Function FontGet(ByRef FontName As String, ByRef Size As SalLong, ByRef EnhancementFlags As SalDecimal) As Boolean Implements ISalWindow.FontGet
        Dim longFlags As SalLong
        Dim result As Boolean = SalControlWindow.FontGet(Me, FontName, Size, longFlags)
        EnhancementFlags = longFlags.ToSalDecimal()
        Return result
    End Function

    Public Function FontGet(ByRef FontName As String, ByRef Size As SalDecimal, ByRef EnhancementFlags As SalDecimal) As Boolean Implements ISalWindow.FontGet
        Dim longSize, longFlags As SalLong
        Dim result As Boolean = SalControlWindow.FontGet(Me, FontName, longSize, longFlags)
        Size = longSize.ToSalDecimal()
        EnhancementFlags = longFlags.ToSalDecimal()
        Return result
    End Function

    Public Function SalColorGet(ByVal salColorIndex As Long) As Long Implements ISalWindow.SalColorGet
        Return SalControlWindow.SalColorGet(Me, salColorIndex)
    End Function

    Public Function SalColorSet(ByVal salColorIndex As Long, ByVal salColor As Long) As Boolean Implements ISalWindow.SalColorSet
        Return SalControlWindow.SalColorSet(Me, salColorIndex, salColor)
    End Function

    Public Function ContextMenuSetPopup(ByVal menuName As SalContextMenu, ByVal flags As Long) As Boolean Implements ISalWindow.ContextMenuSetPopup
        Return SalControlWindow.ContextMenuSetPopup(Me, menuName, flags)
    End Function

    Public Function TrackPopupMenu(ByVal menuName As SalContextMenu, ByVal flags As Long, ByVal xPos As Long, ByVal yPos As Long) As Boolean Implements ISalWindow.TrackPopupMenu
        Return SalWindows.TrackPopupMenuHelper(Me, menuName, flags, xPos, yPos)
    End Function

    Public Function StatusGetText(ByRef Text As String, ByVal MaxLen As Long) As Long Implements ISalWindow.StatusGetText
        ' Without a status bar (m_StatusBar is set only by CreateStatusBar), the result is 0 and
        ' Text is left as it was.
        If m_StatusBar Is Nothing Then Return 0
        ' Strings.Left clips to MaxLen, so "Ready" with MaxLen 3 gives "Rea" and 3. CInt throws
        ' for a MaxLen outside the Int32 range.
        Text = Strings.Left(m_StatusBar.Text, CInt(MaxLen))
        Return Text.Length
    End Function

    Public Function StatusSetText(ByVal Text As String) As Boolean Implements ISalWindow.StatusSetText
        ' Returns False when the form has no status bar, as StatusGetText does.
        If m_StatusBar Is Nothing Then Return False
        m_StatusBar.Text = Text
        Return True
    End Function

    Public Function VisWinGetFlags() As Long Implements ISalWindow.VisWinGetFlags
        Return m_VisWinFlags
    End Function

    Public Function VisWinSetFlags(ByVal WinFlags As Long, ByVal bState As Boolean) As Boolean Implements ISalWindow.VisWinSetFlags
        ' The stored word is replaced even though the method always reports True.
        m_VisWinFlags = SalControlWindow.VisWinSetFlags(Me, m_VisWinFlags, WinFlags, bState)
        Return True
    End Function

    Public Function VisWinSetStyle(ByVal Style As Long, ByVal bState As Boolean) As Boolean Implements ISalWindow.VisWinSetStyle
        ' The fixed name "SalManagedForm" is passed, not WindowClassName, so derived classes are
        ' treated under the same name.
        Return SalControlWindow.VisWinSetStyle("SalManagedForm", Style)
    End Function

    Public Function VisWinGetText() As String Implements ISalWindow.VisWinGetText
        ' Returns the whole caption with no length limit, unlike GetText.
        Return Me.Text
    End Function

#End Region

#Region "ISalParentWindow"

    Public Function GetFirstChild(ByVal TypeMask As Long) As ISalWindow Implements ISalParentWindow.GetFirstChild
        Dim found As ISalWindow = Nothing
        ' GetFirstChildOfContainer builds m_MessageableControls on first use. It remembers the
        ' match's index in m_CurrentChildIndex, which GetNextChildHelper resumes from.
        If GetFirstChildOfContainer(TypeMask, found) Then Return found
        Return Nothing
    End Function

    Public Function GetNextChildHelper(ByVal curChild As ISalWindow, ByVal TypeMask As Long) As ISalWindow Implements ISalParentWindow.GetNextChildHelper
        Dim found As ISalWindow = Nothing
        ' GetNextChildOfContainer does not build the list. GetFirstChild, SendMsgToChildren or
        ' OnLoad must have run first.
        If GetNextChildOfContainer(curChild, TypeMask, found) Then Return found
        Return Nothing
    End Function

    Public Function SendMsgToChildren(ByVal MessageNum As Long, ByVal wParam As Object, ByVal lParam As Object) As Boolean Implements ISalParentWindow.SendMsgToChildren
        ' The helper always returns True, even if some children failed, because failures are only
        ' traced.
        Return SendMsgToChildrenOfContainer(MessageNum, wParam, lParam)
    End Function

    Public Function FindWindow(ByVal sWindowName As String) As ISalWindow Implements ISalParentWindow.FindWindow
        ' Nothing comes back when no window has the name, or when the search throws and the
        ' exception is traced.
        Return FindWindowByName(sWindowName)
    End Function

    Public Function VisWinGetHandle(ByVal sContext As String, ByVal nWindowType As Long) As ISalWindow Implements ISalParentWindow.VisWinGetHandle
        ' sContext is treated as a window name. Only the first window found by that name is tested
        ' against the mask, so a later window with the same name and a matching type is never
        ' tried.
        Dim found As ISalWindow = FindWindowByName(sContext)
        If found IsNot Nothing AndAlso (found.ControlType And nWindowType) <> 0 Then Return found
        Return Nothing
    End Function

    ''' <summary>
    ''' Clears every field of the form; the number cleared.
    ''' </summary>
    Public Function VisWinClearAllFields() As Long Implements ISalParentWindow.VisWinClearAllFields
        Dim count As Long = 0
        ' The list is built by OnLoad's SAM_Create send, so it exists after load. Toolbar entries
        ' are included, because the whole list is walked.
        For Each child As IMessageable In MessageableControls
            Dim ctl As ISalControl = TryCast(child, ISalControl)
            ' Only controls whose ClearField returns True are counted.
            If ctl IsNot Nothing AndAlso ctl.ClearField() Then count += 1
        Next
        Return count
    End Function

    ''' <summary>
    ''' Clears the edited flag of every field of the form; the number of fields.
    ''' </summary>
    Public Function VisWinClearAllEditFlags() As Long Implements ISalParentWindow.VisWinClearAllEditFlags
        Dim count As Long = 0
        For Each child As IMessageable In MessageableControls
            If TypeOf child Is ISalField Then
                ' IsEdited is set through late binding on the object. Every ISalField is counted,
                ' whether or not it was edited.
                CObj(child).IsEdited = False
                count += 1
            End If
        Next
        Return count
    End Function

    ''' <summary>
    ''' The first field marked required (RTYP_FLG_REQUIRED) that holds no value.
    ''' </summary>
    Public Function VisWinIsRequiredFieldNull() As ISalWindow Implements ISalParentWindow.VisWinIsRequiredFieldNull
        ' List order is depth first, with children before their containers, so the first match
        ' follows that order rather than tab order.
        For Each child As IMessageable In MessageableControls
            Dim field As ISalField = TryCast(child, ISalField)
            If field IsNot Nothing AndAlso (field.VisWinGetFlags() And 1) <> 0 AndAlso field.IsNull() Then Return field
        Next
        Return Nothing
    End Function

    Public Function SetDefButton(ByRef objButton As Wpf.Emulation.IButtonControl) As Boolean Implements ISalParentWindow.SetDefButton
        ' The ByRef argument is never reassigned, and the result is always True.
        Me.AcceptButton = objButton
        Return True
    End Function

    Public Function GetDefButton() As SalButton Implements ISalParentWindow.GetDefButton
        ' If the accept button is not a SalButton, the result is Nothing.
        Return TryCast(Me.AcceptButton, SalButton)
    End Function

    ''' <summary>
    ''' Embeds the form in this one and lets it receive the form's messages.
    ''' </summary>
    Public Sub AddChildForm(ByVal formWindow As SalForm) Implements ISalParentWindow.AddChildForm
        ' TopLevel is cleared first, so the form is hosted as a child inside Controls rather than
        ' as its own window.
        formWindow.TopLevel = False
        Me.Controls.Add(formWindow)
        ' With False, the form is inserted at the front of the messageable list, and the toolbar
        ' boundary index moves up by one.
        AddEmbeddedFormToMessageableControls(formWindow, False)
    End Sub

#End Region

#Region "Variable lookup"

    Private Function IVarLookupParent_GetMDI() As IVarLookupMDI Implements IVarLookupParent.GetMDI
        ' GetMDI returns the first open MDI container among all registered forms, which need not
        ' be this form's MdiParent. TryCast gives Nothing when that container does not implement
        ' IVarLookupMDI.
        Return TryCast(GetMDI(), IVarLookupMDI)
    End Function

    ''' <summary>
    ''' The MDI window that holds the form, if any.
    ''' </summary>
    Public Function GetParent() As IVarLookupParent Implements IVarLookupWindow.GetParent
        ' A form that is not an MDI child gives Nothing.
        Return TryCast(Me.MdiParent, IVarLookupParent)
    End Function

    Public Function GetFromAnyForm(ByVal memberName As String) As Object Implements IVarLookupTopLevel.GetFromAnyForm
        ' Other registered forms are searched in registration order, and this form is skipped. If
        ' none exposes the member, a SalReflectionException is thrown instead of Nothing.
        Return GetFromOtherForm(Me, memberName)
    End Function

    Public Sub SetOnAnyForm(ByVal memberName As String, ByVal memberValue As Object) Implements IVarLookupTopLevel.SetOnAnyForm
        ' Unlike GetFromAnyForm, the search includes this form. The exception is thrown only when
        ' no form has the member.
        SetOnOtherForm(Me, memberName, memberValue)
    End Sub

    Public Function LateGet(ByVal varName As String) As Object Implements IVariableLookup.LateGet
        ' Defaults errorOnNotFound to False.
        Return LateGet(varName, False)
    End Function

    Public Function LateGet(ByVal varName As String, ByVal errorOnNotFound As Boolean) As Object Implements IVariableLookup.LateGet
        Dim returnValue As Object = Nothing
        ' Nothing also comes back when the helper reports failure, so a missing member and a
        ' member holding Nothing look alike.
        If SalReflection.LateGetHelper(Me, varName, returnValue, errorOnNotFound) Then Return returnValue
        Return Nothing
    End Function

    Public Sub LateSet(ByVal varName As String, ByVal newValue As Object) Implements IVariableLookup.LateSet
        ' Defaults errorOnNotFound to False, as LateGet does.
        LateSet(varName, newValue, False)
    End Sub

    Public Sub LateSet(ByVal varName As String, ByVal newValue As Object, ByVal errorOnNotFound As Boolean) Implements IVariableLookup.LateSet
        SalReflection.LateSetHelper(Me, varName, newValue, errorOnNotFound)
    End Sub

#End Region

#Region "ISalTopLevelWindow"

    Public Function DestroyWindow() As Boolean Implements ISalTopLevelWindow.DestroyWindow
        ' DestroyWindowInt raises CloseByApp around Close, so OnClosing sends no SAM_Close and
        ' handlers cannot cancel the close.
        Return DestroyWindowInt()
    End Function

    Public Function DestroyForm() As Boolean Implements ISalTopLevelWindow.DestroyForm
        ' Same path as DestroyWindow.
        Return DestroyWindowInt()
    End Function

    Private Sub ISalTopLevelWindow_Close() Implements ISalTopLevelWindow.Close
        ' CloseByApp stays False here, so OnClosing sends SAM_Close, and a FALSE result from its
        ' handlers keeps the form open, unless the owner is already closing.
        MyBase.Close()
    End Sub

    ''' <summary>
    ''' The form's RedrawMenuBar handler sets the Enabled and Checked of its menu bar's menus anew;
    ''' the WPF menu bar shows them as they change.
    ''' </summary>
    Public Function DrawMenuBar() As Boolean Implements ISalTopLevelWindow.DrawMenuBar
        ' OnLoad also calls DrawMenuBar when the menu bar is pressed or one of its submenus opens,
        ' so the handler runs before the menus show.
        SalMessageDispatch.RaiseNamedEvent(Me, "RedrawMenuBar")
        Return True
    End Function

    Public Function GetActiveRibbonPage() As Long Implements ISalTopLevelWindow.GetActiveRibbonPage
        Return Me.ActiveRibbonPage
    End Function

    Public Function SetActiveRibbonPage(ByVal idx As Long) As Boolean Implements ISalTopLevelWindow.SetActiveRibbonPage
        ' CInt throws an OverflowException for an index outside the Int32 range.
        Me.ActiveRibbonPage = CInt(idx)
        Return True
    End Function

    ''' <summary>
    ''' RIBBON_Minimized or RIBBON_Maximized, as the ribbon of the form shows.
    ''' </summary>
    Public Function GetRibbonState(ByRef state As SalDecimal) As Boolean Implements ISalTopLevelWindow.GetRibbonState
        ' SalRibbonGetState reads the ribbon and writes the result into state.
        Return Flat.SalWin.SalRibbonGetState(Me, state)
    End Function

    Public Function StatusSetVisible(ByVal bShow As Boolean) As Boolean Implements ISalTopLevelWindow.StatusSetVisible
        ' Returns False without a status bar, so it cannot be shown or hidden.
        If m_StatusBar Is Nothing Then Return False
        m_StatusBar.Visible = bShow
        Return True
    End Function

    Public Function TBarSetVisible(ByVal bShow As Boolean) As Boolean Implements ISalTopLevelWindow.TBarSetVisible
        ' ToolbarControl scans the direct controls on every access and takes the first SalToolbar.
        If ToolbarControl Is Nothing Then Return False
        ToolbarControl.Visible = bShow
        Return True
    End Function

    ''' <summary>
    ''' SHOW_Normal, SHOW_Minimized or SHOW_Maximized.
    ''' </summary>
    Public Function VisWinShow(ByVal lngShowFlag As Long) As Boolean Implements ISalTopLevelWindow.VisWinShow
        ' An unknown flag returns False and leaves both the window state and the visibility
        ' untouched.
        Select Case lngShowFlag
            Case SalWindows.SHOW_Normal
                Me.WindowState = Wpf.Emulation.FormWindowState.Normal
            Case SalWindows.SHOW_Minimized
                Me.WindowState = Wpf.Emulation.FormWindowState.Minimized
            Case SalWindows.SHOW_Maximized
                Me.WindowState = Wpf.Emulation.FormWindowState.Maximized
            Case Else
                Return False
        End Select
        ' Every accepted flag also makes the form visible, so SHOW_Minimized on a hidden form
        ' shows it minimized.
        Me.Visible = True
        Return True
    End Function

    Public Function VisWinIsMinimized() As Boolean Implements ISalTopLevelWindow.VisWinIsMinimized
        ' Each of these three queries compares WindowState against a single value.
        Return Me.WindowState = Wpf.Emulation.FormWindowState.Minimized
    End Function

    Public Function VisWinIsMaximized() As Boolean Implements ISalTopLevelWindow.VisWinIsMaximized
        Return Me.WindowState = Wpf.Emulation.FormWindowState.Maximized
    End Function

    Public Function VisWinIsRestored() As Boolean Implements ISalTopLevelWindow.VisWinIsRestored
        Return Me.WindowState = Wpf.Emulation.FormWindowState.Normal
    End Function

    Private Function ISalTopLevelWindow_VisWinLoadAccelerator(ByVal hWndNotify As ISalWindow, ByVal lngMsg As Long, ByRef lngKeyDownState As Long, ByVal lngVirtualKey As Long, ByVal lngValue As Long, ByVal intAcceleratorID As Integer) As Integer Implements ISalTopLevelWindow.VisWinLoadAccelerator
        ' The call goes to the shared VisWinLoadAccelerator, whose Long result is narrowed with
        ' CInt. lngKeyDownState is passed by value there, so changes to it do not come back to the
        ' caller.
        Return CInt(VisWinLoadAccelerator(hWndNotify, lngMsg, lngKeyDownState, lngVirtualKey, lngValue))
    End Function

    Private Function ISalTopLevelWindow_VisWinFreeAccelerator(ByRef lngAcc As Integer) As Boolean Implements ISalTopLevelWindow.VisWinFreeAccelerator
        ' The Integer is widened and passed by value to the shared version, which walks the
        ' registered forms. The caller's variable is never changed.
        Return VisWinFreeAccelerator(lngAcc)
    End Function

    Public Function PrintForm() As Boolean Implements ISalTopLevelWindow.PrintForm
        ' DrawAndPrintForm sizes the paper from PageWidth and PageHeight read as inches and prints
        ' one page. It reports False if any drawing step failed.
        Return DrawAndPrintForm(Me)
    End Function

#End Region

End Class
End Namespace
