Imports System.ComponentModel
Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows

''' <summary>
''' A meter (progress bar) that VisWinSetMeter drives.
''' </summary>
Public Class SalProgressBar
    Inherits Wpf.Emulation.ProgressBar
    Implements ISalControl, IMessageable

    ''' <summary>
    ''' Set when the user changed the control since the program last cleared it.
    ''' </summary>
    Public Property IsEdited() As Boolean Implements ISalControl.IsEdited

    ''' <summary>
    ''' Sets the meter to value (shown as a percentage) and returns it.
    ''' </summary>
    Public Function SetProgress(ByVal value As Long) As Long
        ' Me is required here because Visual Basic names are case-insensitive, so a bare Value
        ' would mean the parameter and not the inherited property. The number is stored as given,
        ' with no clamping or scaling in this method.
        Me.Value = value
        ' The argument itself is returned and Value is not read back, so the caller gets the
        ' number it asked for even if the base control converts or limits what it stores. For
        ' example, SetProgress(40) returns 40 whatever Value then holds.
        Return value
    End Function


    ' ISalWindow: the control as a SAL window, through SalControlWindow.
    Protected m_NormalCursor As System.Windows.Input.Cursor
    ''' <summary>
    ''' All three cursor fields start as Nothing. CursorSet, CursorSetFile and CursorClear each pass
    ''' all three to SalControlWindow.SetCursor, together with the lngType code, so the helper sees
    ''' the normal, drag and no-drag cursors on every call.
    ''' </summary>
    Protected m_DragCursor As System.Windows.Input.Cursor
    Protected m_NoDragCursor As System.Windows.Input.Cursor
    ''' <summary>
    ''' WindowGetProperty searches this collection by name through SalWindows.GetSalProperty.
    ''' Nothing in this class fills it, so its contents depend on whoever assigns it.
    ''' </summary>
    Private m_SalProperties As SalPropertyCollection
    ''' <summary>
    ''' The flag word that VisWinGetFlags returns. It starts at 0 and changes only when
    ''' VisWinSetFlags stores the word computed by SalControlWindow.VisWinSetFlags.
    ''' </summary>
    Private m_VisWinFlags As Long

    ''' <summary>
    ''' The window a class instance of the program stands for (its SAL root): when set, it gives
    ''' the parent form and the class name.
    ''' </summary>
    Private m_AltRoot As ISalWindow

    ''' <summary>
    ''' Protected, so only this class and its subclasses can set the root. Once it is set,
    ''' ParentForm and WindowClassName answer for the root instead of this control. Passing Nothing
    ''' brings back the control's own lookup.
    ''' </summary>
    Protected Sub SetAltRoot(ByVal newRoot As ISalWindow)
        m_AltRoot = newRoot
    End Sub

    Private ReadOnly Property ISalWindow_ParentForm() As ISalParentWindow Implements ISalWindow.ParentForm
        Get
            ' With no root, the form is found from this control's own place in the window tree.
            ' With a root, the root's ParentForm is returned, so a control that stands for a class
            ' instance reports that instance's form.
            Return If(m_AltRoot Is Nothing, SalWindows.FindParentForm(Me), m_AltRoot.ParentForm)
        End Get
    End Property

    ''' <summary>
    ''' Overridable, so a derived control can report its own type constant. This class reports
    ''' TYPE_CustControl, which SAL type masks such as the one given to GetNextChild can test.
    ''' </summary>
    Public Overridable ReadOnly Property ControlType() As Long Implements ISalWindow.ControlType
        Get
            Return SalWindows.TYPE_CustControl
        End Get
    End Property

    ''' <summary>
    ''' The Enabled, Visible and Text members that ISalWindow requires are private explicit
    ''' implementations. They forward straight to the control's own properties with no extra logic,
    ''' so a change through either path has the same effect.
    ''' </summary>
    Private Property ISalWindow_Enabled() As Boolean Implements ISalWindow.Enabled
        Get
            Return Me.Enabled
        End Get
        Set(ByVal value As Boolean)
            Me.Enabled = value
        End Set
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

    ''' <summary>
    ''' Ticks are handed to SalControlWindow.OnTick with this control as the target and the timer
    ''' object as the sender, so timer handling is shared with the other SAL controls.
    ''' </summary>
    Private Sub ISalWindow_OnTick(ByVal sender As Object, ByVal e As System.EventArgs) Implements ISalWindow.OnTick
        SalControlWindow.OnTick(Me, sender)
    End Sub

    Public Function BringWindowToTop() As Boolean Implements ISalWindow.BringWindowToTop
        Return SalControlWindow.BringWindowToTop(Me)
    End Function

    Public Function Center() As Boolean Implements ISalWindow.Center
        Return SalControlWindow.Center(Me)
    End Function

    ''' <summary>
    ''' Invalidate and Update both return True unconditionally. The result does not say whether
    ''' anything was redrawn or laid out.
    ''' </summary>
    Private Function ISalWindow_Invalidate() As Boolean Implements ISalWindow.Invalidate
        Me.InvalidateVisual()
        Return True
    End Function

    Private Function ISalWindow_Update() As Boolean Implements ISalWindow.Update
        Me.UpdateLayout()
        Return True
    End Function

    Public Function PutFocus() As Boolean Implements ISalWindow.PutFocus
        Return SalControlWindow.PutFocus(Me)
    End Function

    Public Function GetState() As Long Implements ISalWindow.GetState
        Return SalControlWindow.GetState(Me)
    End Function

    ''' <summary>
    ''' The control's Name is returned as the item name, and the call reports True even when Name is
    ''' empty.
    ''' </summary>
    Public Function GetItemName(ByRef strItemName As String) As Boolean Implements ISalWindow.GetItemName
        strItemName = Me.Name
        Return True
    End Function

    ''' <summary>
    ''' The current Text and the requested Length go to SalControlWindow.GetText, which fills
    ''' strText. That helper's return value is passed back unchanged.
    ''' </summary>
    Public Function GetText(ByRef strText As String, ByVal Length As Long) As Long Implements ISalWindow.GetText
        Return SalControlWindow.GetText(Me.Text, strText, Length)
    End Function

    Public Function GetNextChild(ByVal lngTypeMask As Long) As ISalWindow Implements ISalWindow.GetNextChild
        ' This control is passed as both of the first two arguments, so the search for the next
        ' child of the masked type starts from this control itself.
        Return SalControlWindow.GetNextChild(Me, Me, lngTypeMask)
    End Function

    Public Function WindowClassName() As String Implements ISalWindow.WindowClassName
        ' If picks the object first and then GetType reads its runtime type, so the name comes
        ' from the root when one is set. For example, a subclass MyMeter with no root reports
        ' "MyMeter", not "SalProgressBar".
        Return If(m_AltRoot Is Nothing, Me, m_AltRoot).GetType().Name
    End Function

    Public Function WindowGetProperty(ByVal Name As String, ByRef Value As String) As Boolean Implements ISalWindow.WindowGetProperty
        ' The lookup reads m_SalProperties. The Boolean result comes from the helper and tells
        ' whether Value was filled.
        Return SalWindows.GetSalProperty(m_SalProperties, Name, Value)
    End Function

    ''' <summary>
    ''' The getters fill SalDecimal out parameters, while SetLocation, MoveObject and SetSize take
    ''' plain Decimal. All of them work through SalControlWindow with this control as the subject.
    ''' </summary>
    Public Function GetLocation(ByRef X As SalDecimal, ByRef Y As SalDecimal) As Boolean Implements ISalWindow.GetLocation
        Return SalControlWindow.GetLocation(Me, X, Y)
    End Function

    Public Function SetLocation(ByVal X As Decimal, ByVal Y As Decimal) As Boolean Implements ISalWindow.SetLocation
        Return SalControlWindow.SetLocation(Me, X, Y)
    End Function

    Public Function MoveObject(ByVal X As Decimal, ByVal Y As Decimal) As Boolean Implements ISalWindow.MoveObject
        Return SalControlWindow.MoveObject(Me, X, Y)
    End Function

    Public Function GetSize(ByRef Width As SalDecimal, ByRef Height As SalDecimal) As Boolean Implements ISalWindow.GetSize
        Return SalControlWindow.GetSize(Me, Width, Height)
    End Function

    Public Function SetSize(ByVal Width As Decimal, ByVal Height As Decimal) As Boolean Implements ISalWindow.SetSize
        Return SalControlWindow.SetSize(Me, Width, Height)
    End Function

    Public Function FormUnitsToPixels(ByVal FormUnits As Decimal, ByVal bVertical As Boolean) As Long Implements ISalWindow.FormUnitsToPixels
        ' The conversion is done relative to this control, so both directions use the same window
        ' as the scale reference.
        Return SalWindows.FormUnitsToPixels(FormUnits, bVertical, Me)
    End Function

    Public Function PixelsToFormUnits(ByVal NumPixels As Long, ByVal bVertical As Boolean) As Decimal Implements ISalWindow.PixelsToFormUnits
        Return SalWindows.PixelsToFormUnits(NumPixels, bVertical, Me)
    End Function

    Public Function CursorSet(ByVal curResource As Object, ByVal lngType As Long) As Boolean Implements ISalWindow.CursorSet
        ' ToCursor turns the resource into a cursor. If it yields Nothing, the call returns False
        ' before SetCursor is reached, so a resource that cannot be read leaves the cursors as
        ' they were.
        Dim crs As System.Windows.Input.Cursor = SalControlWindow.ToCursor(curResource)
        If crs Is Nothing Then Return False
        Return SalControlWindow.SetCursor(Me, crs, lngType, m_NormalCursor, m_DragCursor, m_NoDragCursor)
    End Function

    Public Function CursorSetFile(ByVal sFile As String, ByVal lngType As Long) As Boolean Implements ISalWindow.CursorSetFile
        ' The file name goes through the same ToCursor conversion as a resource, with the same
        ' early False when no cursor comes back.
        Dim crs As System.Windows.Input.Cursor = SalControlWindow.ToCursor(sFile)
        If crs Is Nothing Then Return False
        Return SalControlWindow.SetCursor(Me, crs, lngType, m_NormalCursor, m_DragCursor, m_NoDragCursor)
    End Function

    Public Function CursorClear(ByVal lngType As Long) As Boolean Implements ISalWindow.CursorClear
        ' Clearing passes Nothing as the cursor through the same SetCursor path, with lngType
        ' selecting which of the three cursors is cleared.
        Return SalControlWindow.SetCursor(Me, Nothing, lngType, m_NormalCursor, m_DragCursor, m_NoDragCursor)
    End Function

    Public Function FontSet(ByVal FontName As String, ByVal Size As Long, ByVal EnhancementFlags As Long) As Boolean Implements ISalWindow.FontSet
        Return SalControlWindow.FontSet(Me, FontName, Size, EnhancementFlags)
    End Function

    ''' <summary>
    ''' This overload passes its SalLong out parameters straight through. The other three create
    ''' SalLong temporaries for every parameter declared SalDecimal and convert those after the
    ''' call.
    ''' </summary>
    Public Function FontGet(ByRef FontName As String, ByRef Size As SalLong, ByRef EnhancementFlags As SalLong) As Boolean Implements ISalWindow.FontGet
        Return SalControlWindow.FontGet(Me, FontName, Size, EnhancementFlags)
    End Function

    Public Function FontGet(ByRef FontName As String, ByRef Size As SalDecimal, ByRef EnhancementFlags As SalLong) As Boolean Implements ISalWindow.FontGet
        Dim longSize As SalLong
        ' The size is first fetched into a SalLong and then converted, so the decimal gets the
        ' same value the long held. For example, 10 becomes 10.
        Dim result As Boolean = SalControlWindow.FontGet(Me, FontName, longSize, EnhancementFlags)
        ' The conversion runs whether or not the call succeeded, so on a False result Size takes
        ' whatever longSize was left with.
        Size = longSize.ToSalDecimal()
        Return result
    End Function

    Public Function FontGet(ByRef FontName As String, ByRef Size As SalLong, ByRef EnhancementFlags As SalDecimal) As Boolean Implements ISalWindow.FontGet
        Dim longFlags As SalLong
        ' Only the flags need a temporary here. Size is already a SalLong and is passed through
        ' directly.
        Dim result As Boolean = SalControlWindow.FontGet(Me, FontName, Size, longFlags)
        EnhancementFlags = longFlags.ToSalDecimal()
        Return result
    End Function

    Public Function FontGet(ByRef FontName As String, ByRef Size As SalDecimal, ByRef EnhancementFlags As SalDecimal) As Boolean Implements ISalWindow.FontGet
        Dim longSize, longFlags As SalLong
        ' Both out values go through SalLong temporaries and are converted after the call, in the
        ' same way as the single-decimal overloads.
        Dim result As Boolean = SalControlWindow.FontGet(Me, FontName, longSize, longFlags)
        Size = longSize.ToSalDecimal()
        EnhancementFlags = longFlags.ToSalDecimal()
        Return result
    End Function

    Public Function SalColorGet(ByVal salColorIndex As Long) As Long Implements ISalWindow.SalColorGet
        Return SalControlWindow.SalColorGet(Me, salColorIndex)
    End Function

    Public Function SalColorSet(ByVal salColorIndex As Long, ByVal salColor As Long) As Boolean Implements ISalWindow.SalColorSet
        ' The color slot is chosen by salColorIndex. Reading and writing go to the same
        ' SalControlWindow helper pair, so a value set here is what SalColorGet reads back through
        ' that helper.
        Return SalControlWindow.SalColorSet(Me, salColorIndex, salColor)
    End Function

    Public Function ContextMenuSetPopup(ByVal menuName As SalContextMenu, ByVal flags As Long) As Boolean Implements ISalWindow.ContextMenuSetPopup
        Return SalControlWindow.ContextMenuSetPopup(Me, menuName, flags)
    End Function

    Public Function TrackPopupMenu(ByVal menuName As SalContextMenu, ByVal flags As Long, ByVal xPos As Long, ByVal yPos As Long) As Boolean Implements ISalWindow.TrackPopupMenu
        ' Unlike the other members, this one goes through SalWindows.TrackPopupMenuHelper and not
        ' SalControlWindow. The menu is placed at the given xPos and yPos.
        Return SalWindows.TrackPopupMenuHelper(Me, menuName, flags, xPos, yPos)
    End Function

    Public Function StatusGetText(ByRef Text As String, ByVal MaxLen As Long) As Long Implements ISalWindow.StatusGetText
        Return SalControlWindow.StatusGetText(Me, Text, MaxLen)
    End Function

    Public Function StatusSetText(ByVal Text As String) As Boolean Implements ISalWindow.StatusSetText
        ' Status text is read and written through SalControlWindow with this control. GetText caps
        ' its result with MaxLen, while StatusSetText takes the whole string.
        Return SalControlWindow.StatusSetText(Me, Text)
    End Function

    Public Function VisWinGetFlags() As Long Implements ISalWindow.VisWinGetFlags
        ' The stored word is returned as it stands. It is not recomputed from the control's
        ' current state.
        Return m_VisWinFlags
    End Function

    Public Function VisWinSetFlags(ByVal WinFlags As Long, ByVal bState As Boolean) As Boolean Implements ISalWindow.VisWinSetFlags
        ' The helper receives the old word and returns the new one, and storing that result is
        ' what lets VisWinGetFlags see the change. The method reports True whatever the helper
        ' did.
        m_VisWinFlags = SalControlWindow.VisWinSetFlags(Me, m_VisWinFlags, WinFlags, bState)
        Return True
    End Function

    Public Function VisWinSetStyle(ByVal Style As Long, ByVal bState As Boolean) As Boolean Implements ISalWindow.VisWinSetStyle
        ' The helper is given the literal name "SalProgressBar" and not WindowClassName(), so a
        ' subclass or a rooted control is named as the base class here.
        Return SalControlWindow.VisWinSetStyle("SalProgressBar", Style)
    End Function

    Public Function VisWinGetText() As String Implements ISalWindow.VisWinGetText
        ' Text is returned whole. This differs from GetText, which passes the text through
        ' SalControlWindow.GetText with a length.
        Return Me.Text
    End Function


    ' ISalControl: the control's label, clipboard queries and tab order.

    Private m_lblMyLabel As Wpf.Emulation.Label
    ''' <summary>
    ''' The name of the sibling label. InitializeLabel resolves it into m_lblMyLabel, and changing
    ''' LabelName later does not rebind the label until InitializeLabel runs again.
    ''' </summary>
    Private m_labelName As String

    ''' <summary>
    ''' BrowsableAttribute(False) hides Label from designer property grids. The label is normally
    ''' bound at run time by name through InitializeLabel.
    ''' </summary>
    <Browsable(False)>
    Public Property Label As Wpf.Emulation.Label
        Get
            Return m_lblMyLabel
        End Get
        Set(ByVal value As Wpf.Emulation.Label)
            m_lblMyLabel = value
        End Set
    End Property

    Public Property LabelName As String
        Get
            Return m_labelName
        End Get
        Set(ByVal value As String)
            m_labelName = value
        End Set
    End Property

    ''' <summary>
    ''' The label is the sibling Label control named LabelName.
    ''' </summary>
    Public Sub InitializeLabel() Implements ISalControl.InitializeLabel
        ' The method returns with the label untouched when no name is set or there is no parent
        ' yet, so a label bound earlier stays bound.
        If String.IsNullOrEmpty(m_labelName) OrElse Me.ParentControl Is Nothing Then Return
        For Each ctl As Wpf.Emulation.IControl In Me.ParentControl.Controls
            ' Both the name and the type must match, so a non-label control with the same name is
            ' skipped. When several labels share the name, the first one in Controls order is
            ' bound.
            If ctl.Name = m_labelName AndAlso TypeOf ctl Is Wpf.Emulation.Label Then
                m_lblMyLabel = DirectCast(ctl, Wpf.Emulation.Label)
                Exit For
            End If
        Next
    End Sub

    Public Function GetControlLabelText(ByRef strText As String, ByVal intMaxLength As Long) As Long Implements ISalControl.GetControlLabelText
        If m_lblMyLabel Is Nothing Then
            strText = String.Empty
        Else
            ' Math.Max turns a negative limit into 0 before Strings.Left cuts the text. For
            ' example, a label "Progress" with limit 4 gives "Prog" and returns 4, and with limit
            ' -1 it gives "" and returns 0. A limit above Integer.MaxValue makes CInt throw
            ' OverflowException.
            strText = Strings.Left(m_lblMyLabel.Text, CInt(Math.Max(intMaxLength, 0)))
        End If
        Return strText.Length
    End Function

    Public Function SetControlLabelText(ByVal strText As String) As Boolean Implements ISalControl.SetControlLabelText
        ' True is returned even when no label is bound, and the text is then dropped.
        If m_lblMyLabel IsNot Nothing Then m_lblMyLabel.Text = strText
        Return True
    End Function

    ''' <summary>
    ''' The show, hide, enable and disable methods each change the label first and then the control.
    ''' With no label bound, only the control changes, and every one of them returns True.
    ''' </summary>
    Public Function ShowControlAndLabel() As Boolean Implements ISalControl.ShowControlAndLabel
        If m_lblMyLabel IsNot Nothing Then m_lblMyLabel.Visible = True
        Me.Visible = True
        Return True
    End Function

    Public Function HideControlAndLabel() As Boolean Implements ISalControl.HideControlAndLabel
        If m_lblMyLabel IsNot Nothing Then m_lblMyLabel.Visible = False
        Me.Visible = False
        Return True
    End Function

    Public Function EnableControlAndLabel() As Boolean Implements ISalControl.EnableControlAndLabel
        If m_lblMyLabel IsNot Nothing Then m_lblMyLabel.Enabled = True
        Me.Enabled = True
        Return True
    End Function

    Public Function DisableControlAndLabel() As Boolean Implements ISalControl.DisableControlAndLabel
        If m_lblMyLabel IsNot Nothing Then m_lblMyLabel.Enabled = False
        Me.Enabled = False
        Return True
    End Function

    ''' <summary>
    ''' The label as a window, when statics are treated as windows.
    ''' </summary>
    Public Function GetWindowLabel() As ISalWindow Implements ISalControl.GetWindowLabel
        ' This depends on the shared SalManagedForm.bStaticsAsWindows at the time of the call.
        ' TryCast also gives Nothing when the bound label does not implement ISalWindow, so the
        ' caller cannot tell that case from the flag being off.
        If SalManagedForm.bStaticsAsWindows Then Return TryCast(m_lblMyLabel, ISalWindow)
        Return Nothing
    End Function

    ''' <summary>
    ''' A SalProgressBar holds no field value, so there is nothing to clear.
    ''' </summary>
    Public Function ClearField() As Boolean Implements ISalControl.ClearField
        Return True
    End Function

    Public Function DropFilesAcceptFiles(ByVal bAccept As Boolean) As Boolean Implements ISalControl.DropFilesAcceptFiles
        ' Dropping is switched on or off through AllowDrop alone, and the method reports True
        ' either way.
        Me.AllowDrop = bAccept
        Return True
    End Function

    ''' <summary>
    ''' Swaps tab indexes with insertAfterControl, so the control comes right after it; with no control
    ''' the control leaves the tab order.
    ''' </summary>
    Public Function VisWinSetTabOrder(ByVal insertAfterControl As ISalControl) As Boolean Implements ISalControl.VisWinSetTabOrder
        ' TryCast sends any argument that is not an IControl, including Nothing, down the removal
        ' path.
        Dim related As Wpf.Emulation.IControl = TryCast(insertAfterControl, Wpf.Emulation.IControl)
        If related Is Nothing Then
            Me.TabStop = False
            Return True
        End If
        ' Both controls become tab stops before the indexes are compared, so they stay in the tab
        ' order even when no swap follows.
        related.TabStop = True
        Me.TabStop = True
        Dim myTabIndex As Integer = Me.TabIndex
        ' A swap happens only when this control comes first. For example, this at 2 and related at
        ' 5 become 5 and 2. If this is already at 5 and related at 2, or both are equal, the
        ' indexes stay as they are.
        If myTabIndex < related.TabIndex Then
            Me.TabIndex = related.TabIndex
            related.TabIndex = myTabIndex
        End If
        Return True
    End Function

    ''' <summary>
    ''' The control holds no editable text: nothing is cut, copied, pasted, undone or cleared.
    ''' </summary>
    Public Function Can_Cut() As Boolean Implements ISalControl.Can_Cut
        Return False
    End Function

    Public Function Can_Paste() As Boolean Implements ISalControl.Can_Paste
        Return False
    End Function

    Public Function Can_Undo() As Boolean Implements ISalControl.Can_Undo
        Return False
    End Function

    Public Function C_u_t() As Boolean Implements ISalControl.C_u_t
        Return False
    End Function

    Public Function Pasted() As Boolean Implements ISalControl.Pasted
        Return False
    End Function

    Public Function Undone() As Boolean Implements ISalControl.Undone
        Return False
    End Function

    Public Function Cleared() As Boolean Implements ISalControl.Cleared
        Return False
    End Function

    Public Function Copied() As Boolean Implements ISalControl.Copied
        Return False
    End Function


    ' Variable lookup.

    Public Function GetParent() As IVarLookupParent Implements IVarLookupWindow.GetParent
        ' The lookup parent comes from SalControlWindow, so variable lookup goes up the window
        ' tree from this control.
        Return SalControlWindow.GetParent(Me)
    End Function

    Public Function LateGet(ByVal varName As String) As Object Implements IVariableLookup.LateGet
        ' The short overloads pass False for errorOnNotFound. The long forms let the caller ask
        ' the helper to treat a missing name as an error.
        Return LateGet(varName, False)
    End Function

    Public Function LateGet(ByVal varName As String, ByVal errorOnNotFound As Boolean) As Object Implements IVariableLookup.LateGet
        Dim returnValue As Object = Nothing
        ' The helper's Boolean decides the result. On False, Nothing is returned whatever it left
        ' in returnValue, so the caller cannot tell a miss from a variable that holds Nothing.
        If SalReflection.LateGetHelper(Me, varName, returnValue, errorOnNotFound) Then Return returnValue
        Return Nothing
    End Function

    Public Sub LateSet(ByVal varName As String, ByVal newValue As Object) Implements IVariableLookup.LateSet
        LateSet(varName, newValue, False)
    End Sub

    Public Sub LateSet(ByVal varName As String, ByVal newValue As Object, ByVal errorOnNotFound As Boolean) Implements IVariableLookup.LateSet
        ' The set goes through SalReflection.LateSetHelper on this control, with the same
        ' errorOnNotFound choice as LateGet.
        SalReflection.LateSetHelper(Me, varName, newValue, errorOnNotFound)
    End Sub

    ' IMessageable: one event per SAL message (the program's handlers attach to them), the class
    ' handlers that a control class of the program overrides, and UserEvent for its own messages.

    Public Event ActivateForm(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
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
    ''' <summary>
    ''' UserEvent is the one event raised in this class, by FireUserEvent. Native and class messages
    ''' are passed to SalMessageDispatch instead.
    ''' </summary>
    Public Event UserEvent(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    Public ReadOnly Property hwnd() As Integer Implements IMessageable.hwnd
        Get
            ' The handle number comes from SalControlWindow.Hwnd for this control and is not
            ' cached, so each read asks the helper again.
            Return SalControlWindow.Hwnd(Me)
        End Get
    End Property

    Friend Sub FireNativeEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireNativeEvent
        ' Native and class messages both go to SalMessageDispatch with this control and the same
        ' argument object. Friend keeps these entry points within this assembly.
        SalMessageDispatch.FireNativeEvent(Me, MsgEventArgs)
    End Sub

    Friend Sub FireClassEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireClassEvent
        SalMessageDispatch.FireClassEvent(Me, MsgEventArgs)
    End Sub

    Friend Sub FireUserEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireUserEvent
        ' The UserEvent handlers run first. OnUserEvent runs only if none of them set Processed,
        ' so a handler that sets Processed = True keeps a subclass's OnUserEvent from running.
        RaiseEvent UserEvent(MsgEventArgs)
        If Not MsgEventArgs.Processed Then OnUserEvent(MsgEventArgs)
    End Sub

    ''' <summary>
    ''' Every On* handler is empty here, so a subclass that overrides one loses nothing by not
    ''' calling the base.
    ''' </summary>
    Protected Overridable Sub OnActivateForm(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnAnyEdit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnAppExit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnAppStartup(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCaptionDoubleClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnClicked(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCloseForm(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCreate(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCreateComplete(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnColumnSelectClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnContextMenuClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCornerClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCornerDoubleClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCountRows(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDestroy(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDock(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDockChange(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDockResize(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDockResizeNotify(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDoubleClicked(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragDropped(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragEnter(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDroppingDown(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDropFiles(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnEndCellTab(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnFieldEdit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnFetchDone(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnFetchRow(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnFetchRowDone(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnHelp(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnKillFocus(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnPrint(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnReportStart(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnReportFetchInit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnReportFetchNext(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnReportFinish(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnReportNotify(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnRowHeaderClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnRowHeaderDoubleClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnRowValidate(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnRowSetContext(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnScrollBar(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnSetFocus(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnSqlError(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnTimer(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnValidate(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnCustControlCmd(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragCanAutoStart(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragStart(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragEnd(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragNotify(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragExit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnDragMove(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnTabChange(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnRTFFileModified(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnRTFFileExists(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnNavResize(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnItemExpanded(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnItemCollapsed(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnNavGroupExpanded(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnNavGroupCollapsed(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnNavChange(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnXMLRowDone(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnWPFEvent(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    Protected Overridable Sub OnNetException(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    ''' <summary>
    ''' This is the class-level handler for user messages. A control class overrides it to act on
    ''' messages that no UserEvent handler marked as processed.
    ''' </summary>
    Protected Overridable Sub OnUserEvent(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

End Class

End Namespace
