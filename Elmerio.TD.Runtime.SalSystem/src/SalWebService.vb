' Web service base class whose members callers can read and write by name. Each LateGet and
' LateSet overload hands the work to SalReflection helpers, passing this instance, and the shorter
' overloads pass False for errorOnNotFound.
Option Explicit On
Option Infer On

Imports System.Web
Imports System.Web.Services
Public Class SalWebService
    Inherits WebService
    Implements IVarLookupFunClass

    Public Function LateGet(varName As String) As Object _
        Implements IVarLookupFunClass.LateGet
        Return LateGet(varName, False)
    End Function

    Public Function LateGet(varName As String,
                            errorOnNotFound As Boolean) As Object _
        Implements IVarLookupFunClass.LateGet

        Dim varReturn As Object = Nothing
        ' When the helper reports failure, Nothing is returned rather than whatever varReturn
        ' holds.
        If SalReflection.LateGetHelper(Me, varName, varReturn, errorOnNotFound) Then
            Return varReturn
        Else
            Return Nothing
        End If
    End Function

    Public Sub LateSet(varName As String, newValue As Object) _
        Implements IVarLookupFunClass.LateSet
        LateSet(varName, newValue, False)
    End Sub

    Public Sub LateSet(varName As String, newValue As Object,
                       errorOnNotFound As Boolean) _
        Implements IVarLookupFunClass.LateSet

        SalReflection.LateSetHelper(Me, varName, newValue, errorOnNotFound)
    End Sub

End Class
