''' <summary>
''' Wraps a parent lookup object as a control-level lookup. Late gets and sets by name go through
''' the SalReflection helpers, with this wrapper as the target. The shorter overloads pass False for
''' errorOnNotFound, and a get the helper reports as failed returns Nothing. GetParent returns the
''' parent only if it implements IVarLookupParent, while GetHost returns it as stored.
''' </summary>
Public Class SalFunctionContext
    Implements IVarLookupControl

    Private parentCtx As IVariableLookup

    Public Sub New(ByVal parent As IVariableLookup)
        parentCtx = parent
    End Sub

    Public Function LateGet(ByVal varName As String) as Object Implements IVarLookupControl.LateGet
        Return LateGet(varName, false)
    End function
    Public Function LateGet(ByVal varName As String, errorOnNotFound As Boolean) as Object Implements IVarLookupControl.LateGet
        Dim varResult as Object = nothing

        If SalReflection.LateGetHelper(Me ,varName, varResult, errorOnNotFound) Then
            Return varResult
        else
            Return Nothing
        End if

    end function

    Public Sub LateSet(ByVal varName As String, newValue As Object) Implements IVarLookupControl.LateSet
        LateSet(varName, newValue, false)
    End sub
    Public Sub LateSet(ByVal varName As String, newValue As Object, errorOnNotFound As Boolean) Implements IVarLookupControl.LateSet
        SalReflection.LateSetHelper(Me, varName,  newValue, errorOnNotFound)
    End Sub

    Public Function GetParent() As IVarLookupParent Implements IVarLookupControl.GetParent
        Return TryCast(parentCtx, IVarLookupParent)
    End Function


    Public Function GetHost() As IVariableLookup
        Return parentCtx
    End Function


 End Class
