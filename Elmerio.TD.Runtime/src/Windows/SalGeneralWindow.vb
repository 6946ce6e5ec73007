' Provides a window base class plus a small property model with a designer converter.
' SalGeneralWindow takes message arguments through FireNativeEvent, FireClassEvent or
' FireUserEvent, and routes each one by its number to an overridable On... handler. Every handler
' is empty here, so behaviour comes only from subclasses that override them. By-name variable
' reads and writes are passed to SalReflection with the window itself as the target.
' SalPropertyCollection holds SalProperty name/value pairs. SalPropertyConverter turns one pair
' into display text or into a constructor call for designer code generation.
Imports Elmerio.TD.Runtime.SalSystem
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.Reflection

Namespace Windows
''' <summary>
''' Combines message dispatch, the window operations and by-name variable access on one object. The
''' window operations keep no state of their own, so this class answers with fixed or default values
''' until a subclass replaces them.
''' </summary>
Public Class SalGeneralWindow
    Implements ISalWindow, IMessageable, IVariableLookup
    ''' ----------------------------------------------------------------------------------------------------------
    ''' Class to hold common base methods for all windows.
    ''' ----------------------------------------------------------------------------------------------------------
    Friend Sub FireClassEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireClassEvent
        ' Both SAM_ notifications and raw WM_ messages go through this one switch. Select Case
        ' runs only the first case whose constant equals the message number.
        Select Case MsgEventArgs.Message
            Case SalWindows.SAM_Activate : OnActivateForm(MsgEventArgs)
            Case SalWindows.SAM_AnyEdit : OnAnyEdit(MsgEventArgs)
            Case SalWindows.SAM_AppExit : OnAppExit(MsgEventArgs)
            Case SalWindows.SAM_AppStartup : OnAppStartup(MsgEventArgs)
            Case SalWindows.SAM_CaptionDoubleClick : OnCaptionDoubleClick(MsgEventArgs)
            Case SalWindows.SAM_Click : OnClicked(MsgEventArgs)
            Case SalWindows.SAM_Close : OnCloseForm(MsgEventArgs)
            Case SalWindows.SAM_Create : OnCreate(MsgEventArgs)
            Case SalWindows.SAM_CreateComplete : OnCreateComplete(MsgEventArgs)
            Case SalWindows.SAM_ColumnSelectClick : OnColumnSelectClick(MsgEventArgs)
            Case SalWindows.SAM_CornerClick : OnCornerClick(MsgEventArgs)
            Case SalWindows.SAM_CountRows : OnCountRows(MsgEventArgs)
            Case SalWindows.SAM_CornerDoubleClick : OnCornerDoubleClick(MsgEventArgs)
            Case SalWindows.SAM_Destroy : OnDestroy(MsgEventArgs)
            Case SalWindows.SAM_DropDown : OnDroppingDown(MsgEventArgs)
            Case SalWindows.SAM_DropFiles : OnDropFiles(MsgEventArgs)
            Case SalWindows.SAM_DoubleClick : OnDoubleClicked(MsgEventArgs)
            Case SalWindows.SAM_EndCellTab : OnEndCellTab(MsgEventArgs)
            Case SalWindows.SAM_FieldEdit : OnFieldEdit(MsgEventArgs)
            Case SalWindows.SAM_FetchRow : OnFetchedRow(MsgEventArgs)
            Case SalWindows.SAM_FetchRowDone : OnFetchRowDone(MsgEventArgs)
            Case SalWindows.SAM_FetchDone : OnFetchDone(MsgEventArgs)
            Case SalWindows.SAM_Help : OnHelp(MsgEventArgs)
            Case SalWindows.SAM_KillFocus : OnKillFocus(MsgEventArgs)
            Case SalWindows.SAM_ReportStart : OnReportStart(MsgEventArgs)
            Case SalWindows.SAM_ReportFetchInit : OnReportFetchInit(MsgEventArgs)
            Case SalWindows.SAM_ReportFetchNext : OnReportFetchNext(MsgEventArgs)
            Case SalWindows.SAM_ReportFinish : OnReportFinish(MsgEventArgs)
            Case SalWindows.SAM_ReportNotify : OnReportNotify(MsgEventArgs)
            Case SalWindows.SAM_RowHeaderClick : OnRowHeaderClick(MsgEventArgs)
            Case SalWindows.SAM_RowHeaderDoubleClick : OnRowHeaderDoubleClick(MsgEventArgs)
            Case SalWindows.SAM_RowSetContext : OnRowSetContext(MsgEventArgs)
            Case SalWindows.SAM_RowValidate : OnRowValidate(MsgEventArgs)
            Case SalWindows.SAM_SetFocus : OnSetFocus(MsgEventArgs)
            Case SalWindows.SAM_ScrollBar : OnScrollBar(MsgEventArgs)
            Case SalWindows.SAM_SqlError : OnSqlError(MsgEventArgs)
            Case SalWindows.SAM_Timer : OnTimer(MsgEventArgs)
            Case SalWindows.SAM_Validate : OnValidate(MsgEventArgs)
            Case SalWindows.SAM_ContextMenu : OnContextMenuClick(MsgEventArgs)
            Case SalWindows.WM_CHAR : OnWMChar(MsgEventArgs)
            Case SalWindows.WM_RBUTTONDOWN : OnWMRButtonDown(MsgEventArgs)
            Case SalWindows.WM_RBUTTONUP : OnWMRButtonUp(MsgEventArgs)
            Case SalWindows.WM_KEYUP : OnWMKeyUp(MsgEventArgs)
            Case SalWindows.WM_KEYDOWN : OnWMKeyDown(MsgEventArgs)
            Case SalWindows.WM_LBUTTONUP : OnWMLButtonUp(MsgEventArgs)
            Case SalWindows.WM_LBUTTONDOWN : OnWMLButtonDown(MsgEventArgs)
            Case SalWindows.WM_LBUTTONDBLCLK : OnWMLButtonDblClk(MsgEventArgs)
            Case SalWindows.WM_RBUTTONDBLCLK : OnWMRButtonDblClk(MsgEventArgs)
            Case SalWindows.WM_SIZE   : OnWMSize(MsgEventArgs)
            Case SalWindows.WM_MOUSEMOVE   : OnWMMouseMove(MsgEventArgs)
            Case SalWindows.WM_CUT   : OnWMCut(MsgEventArgs)
            Case SalWindows.WM_CLEAR   : OnWMClear(MsgEventArgs)
            Case SalWindows.WM_PASTE   : OnWMPaste(MsgEventArgs)
            ' Numbers not listed above land here. Any value at or above SAM_User goes to
            ' OnUserEvent, for example SAM_User plus 5. An unlisted value below SAM_User is
            ' dropped without any handler being called.
            Case Else : If MsgEventArgs.Message >= SalWindows.SAM_User Then OnUserEvent(MsgEventArgs)
        End Select
    End Sub

    ''' <summary>
    ''' Native messages take the same route as class messages, so overriding one handler covers both
    ''' sources.
    ''' </summary>
    Friend Sub FireNativeEvent(ByRef MsgEventArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs) Implements IMessageable.FireNativeEvent
        FireClassEvent(MsgEventArgs)
    End Sub
    ''' <summary>
    ''' Bypasses the number switch and calls OnUserEvent directly, so the user handler runs even for
    ''' a number below SAM_User.
    ''' </summary>
    Friend Sub FireUserEvent(ByRef MsgEventArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs) Implements IMessageable.FireUserEvent
        OnUserEvent(MsgEventArgs)
    End Sub

    ''' <summary>
    ''' Reports 0 for every instance.
    ''' </summary>
    Friend ReadOnly Property hwnd() As Integer Implements IMessageable.hwnd
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' This is the only handler that takes its argument ByRef. FireClassEvent and FireUserEvent
    ''' also receive the argument ByRef, so an override that assigns a new args object here replaces
    ''' the caller's reference too.
    ''' </summary>
    Protected Overridable Sub OnUserEvent(ByRef MsgEventArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
    End Sub
    ''' <summary>
    ''' These receive the args ByVal, so assigning a new object to the parameter inside an override
    ''' is not seen by the dispatcher. Changes made through the object's own members still reach the
    ''' caller.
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
    Protected Overridable Sub OnCloseForm(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnColumnSelectClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnCornerClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnCornerDoubleClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnCountRows(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnClicked(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnCreate(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnCreateComplete(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnDroppingDown(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnDropFiles(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnDestroy(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnDoubleClicked(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnEndCellTab(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnFieldEdit(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnFetchDone(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnFetchedRow(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnFetchRowDone(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnHelp(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnKillFocus(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnRowHeaderClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnRowHeaderDoubleClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnRowSetContext(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnRowValidate(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnTblDoDetails(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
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
    Protected Overridable Sub OnSetFocus(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnScrollBar(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnSqlError(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnTimer(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnValidate(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnMouseDown(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnContextMenuClick(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnWMRButtonDown(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnWMRButtonUp(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnWMKeyUp(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnWMKeyDown(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnWMLButtonUp(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnWMLButtonDown(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnWMChar(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnWMLButtonDblClk(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnWMRButtonDblClk(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnWMSize(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnWMMouseMove(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnWMCut(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnWMPaste(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub
    Protected Overridable Sub OnWMClear(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    End Sub

    'Actipro doesn't fire an OnTick
    Public Sub OnTick(ByVal sender As Object, ByVal e As System.EventArgs) Implements ISalWindow.OnTick
    End Sub

    'Despite lateGet/lateSet booting first check to see if the property
    'exists before attempting a reflection invoke
    Public Function LateGet(ByVal varName As String) As Object Implements IVariableLookup.LateGet
        ' Forwards with errorOnNotFound set to False.
        Return LateGet(varName, False)
    End Function
    Public Function LateGet(ByVal varName As String, ByVal errorOnNotFound As Boolean) As Object Implements IVariableLookup.LateGet
        Dim objVariable As Object = Nothing
        ' The helper's Boolean result decides the outcome. On success this returns whatever the
        ' helper left in objVariable; otherwise it returns Nothing. A caller therefore cannot tell
        ' a missing name apart from a found variable that holds Nothing.
        If Elmerio.TD.Runtime.SalSystem.SalReflection.LateGetHelper(Me, varName, objVariable, errorOnNotFound) Then
            Return objVariable
        Else
            Return Nothing
        End If
    End Function
    Public Sub LateSet(ByVal varName As String, ByVal newValue As Object) Implements IVariableLookup.LateSet
        ' Forwards with errorOnNotFound set to False.
        LateSet(varName, newValue, False)
    End Sub
    Public Sub LateSet(ByVal varName As String, ByVal newValue As Object, ByVal errorOnNotFound As Boolean) Implements IVariableLookup.LateSet
        ' Delegates the whole lookup and assignment to SalReflection with this instance as the
        ' target, and passes errorOnNotFound through unchanged.
        Elmerio.TD.Runtime.SalSystem.SalReflection.LateSetHelper(Me, varName, newValue, errorOnNotFound)
    End Sub

    Protected Sub SetAltRoot(ByVal newRoot As ISalWindow)

    End Sub

    ''' <summary>
    ''' A function body with no Return statement gives its result type's default: False for Boolean,
    ''' 0 for Long and Decimal, Nothing for String. The members below written this way therefore
    ''' report False or zero, and they leave their ByRef arguments unchanged.
    ''' </summary>
    Public Function BringWindowToTop() As Boolean Implements ISalWindow.BringWindowToTop
    End Function

    Public Function Center() As Boolean Implements ISalWindow.Center
    End Function

    Public Function ContextMenuSetPopup(ByVal menuName As SalContextMenu, ByVal flags As Long) As Boolean Implements ISalWindow.ContextMenuSetPopup
    End Function

    ''' <summary>
    ''' The getter has no Return, so every caller reads 0.
    ''' </summary>
    Public ReadOnly Property ControlType() As Long Implements ISalWindow.ControlType
        Get
        End Get
    End Property

    Public Function CursorClear(ByVal lngType As Long) As Boolean Implements ISalWindow.CursorClear
    End Function

    ''' <summary>
    ''' This Byte-array overload is not part of ISalWindow. A call with a byte array made through an
    ''' ISalWindow reference binds to the Object overload below. The same call made through a
    ''' SalGeneralWindow reference binds here.
    ''' </summary>
    Public Function CursorSet(ByVal curResource As Byte(), ByVal lngType As Long) As Boolean
    End Function

    Public Function CursorSet(ByVal curResource As Object, ByVal lngType As Long) As Boolean Implements ISalWindow.CursorSet
    End Function

    Public Function CursorSetFile(ByVal sFile As String, ByVal lngType As Long) As Boolean Implements ISalWindow.CursorSetFile
    End Function

    ''' <summary>
    ''' The getter yields False and the setter discards the value, so reading Enabled right after
    ''' setting it to True still gives False.
    ''' </summary>
    Public Property Enabled() As Boolean Implements ISalWindow.Enabled
        Get
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' The four overloads cover every pairing of SalDecimal and SalLong for Size and
    ''' EnhancementFlags, so a caller holding either type can pass its variables ByRef. None of them
    ''' writes FontName, Size or EnhancementFlags.
    ''' </summary>
    Public Function FontGet(ByRef FontName As String, ByRef Size As SalDecimal, ByRef EnhancementFlags As SalDecimal) As Boolean Implements ISalWindow.FontGet
    End Function

    Public Function FontGet(ByRef FontName As String, ByRef Size As SalDecimal, ByRef EnhancementFlags As SalLong) As Boolean Implements ISalWindow.FontGet
    End Function

    Public Function FontGet(ByRef FontName As String, ByRef Size As SalLong, ByRef EnhancementFlags As SalDecimal) As Boolean Implements ISalWindow.FontGet
    End Function

    Public Function FontGet(ByRef FontName As String, ByRef Size As SalLong, ByRef EnhancementFlags As SalLong) As Boolean Implements ISalWindow.FontGet
    End Function

    Public Function FontSet(ByVal FontName As String, ByVal Size As Long, ByVal EnhancementFlags As Long) As Boolean Implements ISalWindow.FontSet
    End Function

    Public Function FormUnitsToPixels(ByVal FormUnits As Decimal, ByVal bVertical As Boolean) As Long Implements ISalWindow.FormUnitsToPixels
    End Function

    Public Function GetItemName(ByRef strItemName As String) As Boolean Implements ISalWindow.GetItemName
    End Function

    Public Function GetLocation(ByRef X As SalDecimal, ByRef Y As SalDecimal) As Boolean Implements ISalWindow.GetLocation
    End Function

    ''' <summary>
    ''' Returns Nothing for any mask, so a loop that walks child windows until Nothing stops at
    ''' once.
    ''' </summary>
    Public Function GetNextChild(ByVal lngTypeMask As Long) As ISalWindow Implements ISalWindow.GetNextChild
        Return Nothing
    End Function

    Public Function GetSize(ByRef Width As SalDecimal, ByRef Height As SalDecimal) As Boolean Implements ISalWindow.GetSize
    End Function

    Public Function GetState() As Long Implements ISalWindow.GetState
    End Function

    Public Function GetText(ByRef Text As String, ByVal MaxLength As Long) As Long Implements ISalWindow.GetText
    End Function

    Public Function Invalidate() As Boolean Implements ISalWindow.Invalidate
    End Function

    Public Function MoveObject(ByVal X As Decimal, ByVal Y As Decimal) As Boolean Implements ISalWindow.MoveObject
    End Function

    ''' <summary>
    ''' Nothing for every instance, so callers must test it before using any member of the parent.
    ''' </summary>
    Public ReadOnly Property ParentForm() As ISalParentWindow Implements ISalWindow.ParentForm
        Get
            Return Nothing
        End Get
    End Property

    Public Function PixelsToFormUnits(ByVal NumPixels As Long, ByVal bVertical As Boolean) As Decimal Implements ISalWindow.PixelsToFormUnits
    End Function

    Public Function PutFocus() As Boolean Implements ISalWindow.PutFocus
    End Function

    Public Function SalColorGet(ByVal salColorIndex As Long) As Long Implements ISalWindow.SalColorGet
    End Function

    Public Function SalColorSet(ByVal salColorIndex As Long, ByVal salColor As Long) As Boolean Implements ISalWindow.SalColorSet
    End Function

    Public Function SetLocation(ByVal X As Decimal, ByVal Y As Decimal) As Boolean Implements ISalWindow.SetLocation
    End Function

    Public Function SetSize(ByVal Width As Decimal, ByVal Height As Decimal) As Boolean Implements ISalWindow.SetSize
    End Function

    Public Function StatusGetText(ByRef Text As String, ByVal MaxLen As Long) As Long Implements ISalWindow.StatusGetText
    End Function

    Public Function StatusSetText(ByVal Text As String) As Boolean Implements ISalWindow.StatusSetText
    End Function

    ''' <summary>
    ''' The getter returns String.Empty rather than Nothing, and the setter keeps nothing, so Text
    ''' reads as empty after any assignment.
    ''' </summary>
    Public Property Text() As String Implements ISalWindow.Text
        Get
            Return String.Empty
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Public Function TrackPopupMenu(ByVal menuName As SalContextMenu, ByVal flags As Long, ByVal xPos As Long, ByVal yPos As Long) As Boolean Implements ISalWindow.TrackPopupMenu
    End Function

    Public Function Update() As Boolean Implements ISalWindow.Update
    End Function

    ''' <summary>
    ''' Same pattern as Enabled: the getter yields False and the assigned value is dropped.
    ''' </summary>
    Public Property Visible() As Boolean Implements ISalWindow.Visible
        Get
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Public Function VisWinGetFlags() As Long Implements ISalWindow.VisWinGetFlags
    End Function

    ''' <summary>
    ''' Gives String.Empty, whereas WindowClassName below gives Nothing.
    ''' </summary>
    Public Function VisWinGetText() As String Implements ISalWindow.VisWinGetText
        Return String.Empty
    End Function

    Public Function VisWinSetFlags(ByVal WinFlags As Long, ByVal bState As Boolean) As Boolean Implements ISalWindow.VisWinSetFlags
    End Function

    Public Function VisWinSetStyle(ByVal Style As Long, ByVal bState As Boolean) As Boolean Implements ISalWindow.VisWinSetStyle
    End Function

    ''' <summary>
    ''' Returns Nothing. VB's = operator treats this as equal to "", but calling a String member
    ''' such as Length on the result throws NullReferenceException.
    ''' </summary>
    Public Function WindowClassName() As String Implements ISalWindow.WindowClassName
        Return Nothing
    End Function

    Public Function WindowGetProperty(ByVal Name As String, ByRef Value As String) As Boolean Implements ISalWindow.WindowGetProperty
    End Function

End Class

''' <summary>
''' Serializable list of SalProperty items built on CollectionBase, whose List member runs the base
''' class's validation before storing an item.
''' </summary>
<System.SerializableAttribute()> _
Public Class SalPropertyCollection
    Inherits CollectionBase

    ''' <summary>
    ''' Raised after an Add that completes; Remove raises no event.
    ''' </summary>
    Public Event Create()

    Public Sub Add(ByVal newProperty As SalProperty)
        ' A Nothing argument is only traced at error level here. List.Add then runs CollectionBase
        ' validation, which rejects Nothing with ArgumentNullException, so Create is not raised
        ' for it.
        If newProperty Is Nothing Then
            SalTrace.WriteLine("SalPropertyCollection", "Add", "SalProperty to Add is null.", TraceLevel.Error)
        End If
        List.Add(newProperty)
        RaiseEvent Create()
    End Sub

    Public Sub Remove(ByVal index As Integer)
        ' An index outside 0 to Count-1 is traced and ignored instead of throwing. With Count 3,
        ' index 3 or -1 leaves the list unchanged.
        If index > Count - 1 Or index < 0 Then
            SalTrace.WriteLine("SalPropertyCollection", "Remove", "Invalid Index.", TraceLevel.Error)
        Else
            List.RemoveAt(index)
        End If
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As SalProperty
        Get
            ' There is no range check here, so an invalid index makes List.Item throw
            ' ArgumentOutOfRangeException. Otherwise the stored object is cast back to
            ' SalProperty.
            Return CType(List.Item(index), SalProperty)
        End Get
    End Property
End Class

''' <summary>
''' The TypeConverter attribute makes designers and TypeDescriptor use SalPropertyConverter for this
''' type's display text and generated code.
''' </summary>
<TypeConverter(GetType(SalPropertyConverter))> _
Public Class SalProperty
    ''' <summary>
    ''' The parameterless form leaves Name and Value as Nothing and IsEncoded as False.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' The plain-string form marks the value as not encoded.
    ''' </summary>
    Public Sub New(ByVal newName As String, ByVal newValue As String)
        myName = newName : myValue = newValue : myIsEncoded = False
    End Sub
    Public Sub New(ByVal newName As String, ByVal newValue As SalBase64String)
        ' Keeps the text from newValue.Value and sets IsEncoded to True. This constructor is the
        ' only code shown that sets the flag.
        myName = newName : myValue = newValue.Value : myIsEncoded = True
    End Sub

    Private myName As String
    Public Property Name() As String
        Get
            Return myName
        End Get
        Set(ByVal Value As String)
            myName = Value
        End Set
    End Property
    Private myValue As String
    Public Property Value() As String
        Get
            Return myValue
        End Get
        Set(ByVal Value As String)
            myValue = Value
        End Set
    End Property
    Private myIsEncoded As Boolean
    ''' <summary>
    ''' Read-only: it is fixed at construction, and later changes to Name or Value do not alter it.
    ''' </summary>
    Public ReadOnly Property IsEncoded() As Boolean
        Get
            Return myIsEncoded
        End Get
    End Property
End Class
''' <summary>
''' Designer converter for SalProperty. It produces Name=Value display text and an
''' InstanceDescriptor, so generated code can rebuild a property through a constructor call.
''' </summary>
Public Class SalPropertyConverter
    Inherits TypeConverter

    ' Overrides the CanConvertTo method of TypeConverter.
    ' The ITypeDescriptorContext interface provides the context for the
    ' conversion. Typically, this interface is used at design time to 
    ' provide information about the design-time container.
    Public Overloads Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, _
       ByVal destinationType As Type) As Boolean

        ' InstanceDescriptor support lets designer code serialization emit a New SalProperty(name,
        ' value) call to recreate the item.
        If destinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) Then
            Return True
        End If

        If destinationType Is GetType(System.String) Then
            Return True
        End If

        ' Always call the base to see if it can perform the conversion.
        Return MyBase.CanConvertTo(context, destinationType)

    End Function

    ' Overrides the ConvertTo method of TypeConverter.
    Public Overloads Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, _
       ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, _
       ByVal destinationType As Type) As Object

        ' String output is handled before the base call. The value is cast to SalProperty, so any
        ' other object type fails with InvalidCastException.
        If (destinationType Is GetType(System.String)) Then
            ' VB's string = treats Nothing as equal to "", so a property with no name also shows
            ' the placeholder. With Name "Color" and Value "Red" the text is "Color=Red"; with
            ' Value Nothing it is "Color=".
            If CType(value, SalProperty).Name = "" Then
                Return "New Property=Undefined"
            Else
                Return CType(value, SalProperty).Name & "=" & CType(value, SalProperty).Value
            End If

        End If

        If destinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) Then
            Dim ctor As ConstructorInfo
            ' Selects the two-String constructor, so generated code passes only Name and Value. A
            ' property built from a SalBase64String is therefore recreated with IsEncoded False.
            ctor = GetType(SalProperty).GetConstructor(New Type() {GetType(String), GetType(String)})
            Dim sp As SalProperty = CType(value, SalProperty)
            Return New System.ComponentModel.Design.Serialization.InstanceDescriptor(ctor, New Object() {sp.Name, sp.Value})
        End If

        ' Always call base, even if you can't convert.
        Return MyBase.ConvertTo(context, culture, value, destinationType)

    End Function
End Class
End Namespace
