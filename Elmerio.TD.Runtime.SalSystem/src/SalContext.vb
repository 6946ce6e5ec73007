' Holds the context for one evaluation: a code-context lookup, an optional window item, and the
' reflection Module of the code being run. The constructors fill in whichever of these the caller
' leaves out. Combine builds a context that keeps one context's code and module but uses another
' context's window item. Equality compares only the code context and the window item, by
' reference.
Imports System.Reflection

Public Class SalContext
    Public Property CodeContext() As IVariableLookup
        Get
            Return _CodeContext
        End Get
        Set(value As IVariableLookup)
            _CodeContext = value
        End Set
    End Property

    Public Property hWndItem() As IVarLookupWindow
        Get
            Return _hWndItem
        End Get
        Set(value As IVarLookupWindow)
            _hWndItem = value
        End Set
    End Property

    Public Property cxtModule() As [Module]
        Get
            Return _cxtModule
        End Get
        Set(value As [Module])
            _cxtModule = value
        End Set
    End Property

    Public Sub New(ByVal pCodeContext As IVariableLookup)
        _CodeContext = pCodeContext
        ' The window item is set only when the code context also implements IVarLookupWindow;
        ' otherwise it is Nothing.
        _hWndItem = TryCast(pCodeContext, IVarLookupWindow)

        ' A Nothing code context leaves the module as Nothing.
        If pCodeContext IsNot Nothing Then _
            _cxtModule = pCodeContext.[GetType]().Module
    End Sub

    Public Sub New(ByVal pCodeContext As IVariableLookup, ByVal phWndItem As IVarLookupWindow)
        _CodeContext = pCodeContext
        _hWndItem = phWndItem
        If pCodeContext IsNot Nothing Then
            _cxtModule = pCodeContext.[GetType]().Module
        ElseIf phWndItem IsNot Nothing Then
            _cxtModule = phWndItem.[GetType]().Module
        End If
    End Sub

    Public Sub New(ByVal pCodeContext As IVariableLookup, ByVal phWndItem As IVarLookupWindow, ByVal pcxtModule As [Module])
        _CodeContext = pCodeContext
        _hWndItem = phWndItem
        _cxtModule = pcxtModule
    End Sub

    Public Shared Function Combine(ByVal newContext As SalContext, ByVal hWndItemContext As SalContext) As SalContext
        ' The window items are compared by reference; when they match, newContext is returned
        ' unchanged and no new object is created.
        If newContext.hWndItem Is hWndItemContext.hWndItem Then
            Return newContext
        End If
        ' Keeps newContext's code context and module but swaps in the other context's window item.
        Return New SalContext(newContext.CodeContext, hWndItemContext.hWndItem, newContext.cxtModule)
    End Function

    Private _CodeContext As IVariableLookup
    Private _hWndItem As IVarLookupWindow
    Private _cxtModule As [Module]

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Nothing Then Return False

        Dim objAsContext As SalContext = TryCast(obj, SalContext)

        If (Not (objAsContext Is Nothing)) Then
            Return Equals(objAsContext)
        Else
            Return False
        End If
    End Function
    Public Overloads Function Equals(ByVal otherContext As SalContext) As Boolean
        If (Not (otherContext Is Nothing)) Then
            ' The module is not compared, so two contexts that differ only in module count as
            ' equal.
            If (Not (Me._CodeContext Is otherContext.CodeContext) OrElse Not (Me._hWndItem Is otherContext.hWndItem)) Then
                Return False
            Else
                Return True
            End If
        Else
            Return False
        End If
    End Function
End Class
