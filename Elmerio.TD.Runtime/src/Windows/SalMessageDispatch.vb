Imports System.Reflection
Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows

''' <summary>
''' The SAL message dispatch of the controls that name their events and class handlers after the
''' messages (SalButton, SalOptionButton, SalProgressBar, SalTabControl, SalNavigationBar,
''' SalWPFHost, SalAxHost, SalManagedForm): a message raises the event of its name, where the
''' program's handlers are, then, unless a handler marked it processed, the class handler On plus
''' that name, which a control class of the program overrides.
''' </summary>
Friend NotInheritable Class SalMessageDispatch

    Private Sub New()
    End Sub

    Private Shared ReadOnly EventNames As New Dictionary(Of Long, String) From {
        {SalWindows.SAM_Activate, "Activate"},
        {SalWindows.SAM_AnyEdit, "AnyEdit"},
        {SalWindows.SAM_AppExit, "AppExit"},
        {SalWindows.SAM_AppStartup, "AppStartup"},
        {SalWindows.SAM_CaptionDoubleClick, "CaptionDoubleClick"},
        {SalWindows.SAM_Click, "Clicked"},
        {SalWindows.SAM_Close, "CloseForm"},
        {SalWindows.SAM_Create, "Create"},
        {SalWindows.SAM_CreateComplete, "CreateComplete"},
        {SalWindows.SAM_ColumnSelectClick, "ColumnSelectClick"},
        {SalWindows.SAM_ContextMenu, "ContextMenuClick"},
        {SalWindows.SAM_CornerClick, "CornerClick"},
        {SalWindows.SAM_CornerDoubleClick, "CornerDoubleClick"},
        {SalWindows.SAM_CountRows, "CountRows"},
        {SalWindows.SAM_Destroy, "Destroy"},
        {SalWindows.SAM_Dock, "Dock"},
        {SalWindows.SAM_DockChange, "DockChange"},
        {SalWindows.SAM_DockResize, "DockResize"},
        {SalWindows.SAM_DockResizeNotify, "DockResizeNotify"},
        {SalWindows.SAM_DoubleClick, "DoubleClicked"},
        {SalWindows.SAM_DragDrop, "DragDropped"},
        {SalWindows.SAM_DragEnter, "DragEnter"},
        {SalWindows.SAM_DropDown, "DroppingDown"},
        {SalWindows.SAM_DropFiles, "DropFiles"},
        {SalWindows.SAM_EndCellTab, "EndCellTab"},
        {SalWindows.SAM_FieldEdit, "FieldEdit"},
        {SalWindows.SAM_FetchDone, "FetchDone"},
        {SalWindows.SAM_FetchRow, "FetchRow"},
        {SalWindows.SAM_FetchRowDone, "FetchRowDone"},
        {SalWindows.SAM_Help, "Help"},
        {SalWindows.SAM_KillFocus, "KillFocus"},
        {SalWindows.SAM_Print, "Print"},
        {SalWindows.SAM_ReportStart, "ReportStart"},
        {SalWindows.SAM_ReportFetchInit, "ReportFetchInit"},
        {SalWindows.SAM_ReportFetchNext, "ReportFetchNext"},
        {SalWindows.SAM_ReportFinish, "ReportFinish"},
        {SalWindows.SAM_ReportNotify, "ReportNotify"},
        {SalWindows.SAM_RowHeaderClick, "RowHeaderClick"},
        {SalWindows.SAM_RowHeaderDoubleClick, "RowHeaderDoubleClick"},
        {SalWindows.SAM_RowValidate, "RowValidate"},
        {SalWindows.SAM_RowSetContext, "RowSetContext"},
        {SalWindows.SAM_ScrollBar, "ScrollBar"},
        {SalWindows.SAM_SetFocus, "SetFocus"},
        {SalWindows.SAM_SqlError, "SqlError"},
        {SalWindows.SAM_Timer, "Timer"},
        {SalWindows.SAM_Validate, "Validate"},
        {SalWindows.SAM_CustControlCmd, "CustControlCmd"},
        {SalWindows.SAM_CanAutoStart, "DragCanAutoStart"},
        {SalWindows.SAM_DragStart, "DragStart"},
        {SalWindows.SAM_DragEnd, "DragEnd"},
        {SalWindows.SAM_DragNotify, "DragNotify"},
        {SalWindows.SAM_DragExit, "DragExit"},
        {SalWindows.SAM_DragMove, "DragMove"},
        {SalWindows.SAM_TabChange, "TabChange"},
        {SalWindows.SAM_RTFFileModified, "RTFFileModified"},
        {SalWindows.SAM_RTFFileExists, "RTFFileExists"},
        {SalWindows.SAM_NavResize, "NavResize"},
        {SalWindows.SAM_ItemExpanded, "ItemExpanded"},
        {SalWindows.SAM_ItemCollapsed, "ItemCollapsed"},
        {SalWindows.SAM_NavGroupExpanded, "NavGroupExpanded"},
        {SalWindows.SAM_NavGroupCollapsed, "NavGroupCollapsed"},
        {SalWindows.SAM_NavChange, "NavChange"},
        {SalWindows.SAM_XMLRowDone, "XMLRowDone"},
        {SalWindows.SAM_WPFEvent, "WPFEvent"},
        {SalWindows.SAM_NetException, "NetException"}
    }

    Public Shared Sub FireNativeEvent(ByVal target As IMessageable, ByRef MsgEventArgs As WindowsMsgEventArgs)
        Dim name As String = Nothing
        If EventNames.TryGetValue(MsgEventArgs.Message, name) Then RaiseNamedEvent(target, ControlEventName(target, name), MsgEventArgs)
        If Not MsgEventArgs.Processed Then target.FireClassEvent(MsgEventArgs)
    End Sub

    ''' <summary>
    ''' Raises the event of that name on the window, with those arguments, if any handler is attached.
    ''' </summary>
    Public Shared Sub RaiseNamedEvent(ByVal target As Object, ByVal name As String, ByVal ParamArray args As Object())
        Dim handlers As [Delegate] = GetEventHandlers(target, name)
        If handlers IsNot Nothing Then handlers.DynamicInvoke(args)
    End Sub

    ''' <summary>
    ''' SAM_Activate is ActivateForm on the controls that declare that event, else Activate.
    ''' </summary>
    Private Shared Function ControlEventName(ByVal target As IMessageable, ByVal name As String) As String
        If name = "Activate" AndAlso GetEventField(target.GetType(), "ActivateForm") IsNot Nothing Then Return "ActivateForm"
        Return name
    End Function

    ''' <summary>
    ''' A message from SAM_User on that has no name of its own goes to OnUserEvent.
    ''' </summary>
    Public Shared Sub FireClassEvent(ByVal target As IMessageable, ByRef MsgEventArgs As WindowsMsgEventArgs)
        Dim name As String = Nothing
        If Not EventNames.TryGetValue(MsgEventArgs.Message, name) Then
            If MsgEventArgs.Message < SalWindows.SAM_User Then Return
            name = "UserEvent"
        End If
        name = ControlEventName(target, name)
        Dim hook As MethodInfo = target.GetType().GetMethod("On" & name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic,
                                                             Nothing, New Type() {GetType(WindowsMsgEventArgs)}, Nothing)
        If hook IsNot Nothing Then hook.Invoke(target, New Object() {MsgEventArgs})
    End Sub

    ''' <summary>
    ''' The handlers attached to the event: VB keeps them in the field named after the event plus
    ''' "Event", in the class that declares it.
    ''' </summary>
    Private Shared Function GetEventHandlers(ByVal target As Object, ByVal eventName As String) As [Delegate]
        Dim field As FieldInfo = GetEventField(target.GetType(), eventName)
        If field Is Nothing Then Return Nothing
        Return TryCast(field.GetValue(target), [Delegate])
    End Function

    Private Shared Function GetEventField(ByVal t As Type, ByVal eventName As String) As FieldInfo
        While t IsNot Nothing
            Dim field As FieldInfo = t.GetField(eventName & "Event", BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
            If field IsNot Nothing Then Return field
            t = t.BaseType
        End While
        Return Nothing
    End Function

End Class

End Namespace
