''' <summary>
''' Base of the functional classes (user-defined classes) of a SAL program. Their variables are
''' fields, read and written by name through SalReflection.
''' </summary>
Public Class SalFunctionalClass
    Implements IVarLookupFunClass

    ''' <summary>
    ''' Marks an instance that stands for a NULL object in a SalArray slot.
    ''' </summary>
    Public SAL_Internal_NullUDV As Boolean

    Public Function LateGet(ByVal varName As String) As Object Implements IVariableLookup.LateGet
        Return LateGet(varName, False)
    End Function

    Public Function LateGet(ByVal varName As String, ByVal errorOnNotFound As Boolean) As Object Implements IVariableLookup.LateGet
        Dim varResult As Object = Nothing
        If SalReflection.LateGetHelper(Me, varName, varResult, errorOnNotFound) Then Return varResult
        Return Nothing
    End Function

    Public Sub LateSet(ByVal varName As String, ByVal newValue As Object) Implements IVariableLookup.LateSet
        LateSet(varName, newValue, False)
    End Sub

    Public Sub LateSet(ByVal varName As String, ByVal newValue As Object, ByVal errorOnNotFound As Boolean) Implements IVariableLookup.LateSet
        SalReflection.LateSetHelper(Me, varName, newValue, errorOnNotFound)
    End Sub

    ''' <summary>
    ''' The window context of a class method: the caller's window when one is passed, else the
    ''' class's root window.
    ''' </summary>
    Public Function GetItemContext(ByVal winCtx As Object, ByVal myRoot As Object) As Object
        If winCtx IsNot Nothing Then Return winCtx
        Return myRoot
    End Function
End Class
