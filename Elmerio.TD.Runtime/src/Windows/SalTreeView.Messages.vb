Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows
Partial Public Class SalTreeView

    Public Event UserEvent As UserEventEventHandler

    ''' <summary>
    ''' Subclasses override this hook for the program's own messages (SAM_User and above).
    ''' </summary>
    Protected Overridable Sub OnUserEvent(ByRef MsgEventArgs As WindowsMsgEventArgs)
    End Sub

    ''' <summary>
    ''' Calls the class handler of the message; the program's own messages go to OnUserEvent.
    ''' </summary>
    Friend Sub FireClassEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireClassEvent
        Select Case MsgEventArgs.Message
            Case Is >= SalWindows.SAM_User
                OnUserEvent(MsgEventArgs)
        End Select
    End Sub

    ''' <summary>
    ''' UserEvent is raised first; OnUserEvent runs unless a handler marked the message Processed.
    ''' </summary>
    Friend Sub FireUserEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireUserEvent
        RaiseEvent UserEvent(MsgEventArgs)
        If Not MsgEventArgs.Processed Then OnUserEvent(MsgEventArgs)
    End Sub

    Public Function GetParent() As IVarLookupParent Implements IVarLookupWindow.GetParent
        Return SalControlWindow.GetParent(Me)
    End Function

    Public Function LateGet(ByVal varName As String) As Object Implements IVariableLookup.LateGet
        Return LateGet(varName, False)
    End Function

    Public Function LateGet(ByVal varName As String, ByVal errorOnNotFound As Boolean) As Object Implements IVariableLookup.LateGet
        Dim returnValue As Object = Nothing
        If SalReflection.LateGetHelper(Me, varName, returnValue, errorOnNotFound) Then Return returnValue
        Return Nothing
    End Function

    Public Sub LateSet(ByVal varName As String, ByVal newValue As Object) Implements IVariableLookup.LateSet
        LateSet(varName, newValue, False)
    End Sub

    Public Sub LateSet(ByVal varName As String, ByVal newValue As Object, ByVal errorOnNotFound As Boolean) Implements IVariableLookup.LateSet
        SalReflection.LateSetHelper(Me, varName, newValue, errorOnNotFound)
    End Sub

    Public ReadOnly Property hwnd() As Integer Implements IMessageable.hwnd
        Get
            Return SalControlWindow.Hwnd(Me)
        End Get
    End Property

End Class
End Namespace
