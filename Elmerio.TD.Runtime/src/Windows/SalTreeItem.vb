' Tree node that carries an editable flag, a Long item value and a number fixed at construction.
' The parameterless and flag-only constructors draw numbers from a counter shared across
' instances. The other two take a caller-supplied number and leave the counter alone.
' RemoveDynamicNodes prunes children flagged IsDynamic throughout the subtree.
Imports Elmerio.TD.Runtime.Wpf.Emulation

Namespace Windows
Public Class SalTreeItem
    Inherits TreeNode
    Private m_Editable As Boolean = True
    Private m_ItemData As Long

#Region "Auto Numbering"

    'Used to be in sync with the win32 LB/TV item numbering
    Private Shared m_nextNodeNumber As Long = 1
    Private ReadOnly m_NodeNumber As Long
#End Region

#Region "Construction"

    Public Sub New()
        Editable = True
        m_NodeNumber = m_nextNodeNumber
        m_nextNodeNumber += 1
    End Sub

    ''' <summary>
    ''' The ByRef number is only read, so the shared counter stays where it was.
    ''' </summary>
    Public Sub New(ByRef nodeNumber As Long)
        Editable = True
        m_NodeNumber = nodeNumber
    End Sub

    Public Sub New(ByVal editable As Boolean)
        Me.Editable = editable
        m_NodeNumber = m_nextNodeNumber
        m_nextNodeNumber += 1
    End Sub

    Public Sub New(ByRef nodeNumber As Long, ByVal editable As Boolean)
        Me.Editable = editable
        m_NodeNumber = nodeNumber
    End Sub

#End Region

#Region "Properties"

    ' Native does not support setting dynamic TreeNodes from SAL.
    Friend Property IsDynamic As Boolean = False

    Public ReadOnly Property NodeNumber() As Long
        Get
            Return m_NodeNumber
        End Get
    End Property
    Public Property ItemData() As Long
        Get
            Return m_ItemData
        End Get
        Set(ByVal value As Long)
            m_ItemData = value
        End Set
    End Property

#End Region


    Friend Sub RemoveDynamicNodes()

        ' Walking from the last index down keeps unvisited children at their indices while others
        ' are removed.
        For i As Integer = Me.Nodes.Count - 1 To 0 Step -1
            ' Any child that is not a SalTreeItem makes CType throw an InvalidCastException.
            Dim item As SalTreeItem = CType(Me.Nodes(i), SalTreeItem)
            If item.IsDynamic Then
                ' A removed dynamic node takes its whole subtree with it, so there is no recursion
                ' into it.
                Me.Nodes.Remove(item)
            Else
                item.RemoveDynamicNodes()
            End If
        Next
    End Sub

End Class

End Namespace
