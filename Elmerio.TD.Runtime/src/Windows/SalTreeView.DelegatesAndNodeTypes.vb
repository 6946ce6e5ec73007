#Region "Option Statements"

Option Strict On
Option Explicit On

#End Region

#Region "Imports Statements"


Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Wpf.Emulation


#End Region

Namespace Windows


  Partial Public Class SalTreeView
    Inherits Wpf.Emulation.TreeView
    Implements ISalTreeView
    Implements ISalList
    Implements IMessageable

#Region "IMessageable Delegate Declarations"

#Region "Sal..."

    ''' <summary>
    ''' Every handler here takes the same WindowsMsgEventArgs, so one argument type carries all of
    ''' these messages.
    ''' </summary>
    Public Delegate Sub KillFocusEventHandler(
        ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    Public Delegate Sub PrintEventHandler(
        ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    Public Delegate Sub ReportFetchInitEventHandler(
      ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    Public Delegate Sub ReportFetchNextEventHandler(
      ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    Public Delegate Sub ReportFinishEventHandler(
      ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    Public Delegate Sub ReportNotifyEventHandler(
      ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    Public Delegate Sub ReportStartEventHandler(
      ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    Public Delegate Sub SetFocusEventHandler(
     ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    Public Delegate Sub SqlErrorEventHandler(
      ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    Public Delegate Sub TimerEventHandler(
       ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    Public Delegate Sub UserEventEventHandler(
      ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    Public Delegate Sub ValidateEventHandler(
      ByVal WindowsMsgArgs As WindowsMsgEventArgs)

#End Region

#Region "WM_..."

    Public Delegate Sub WMKeyDownEventHandler(
      ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    Public Delegate Sub WMMouseMoveEventHandler(
      ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    Public Delegate Sub WMRButtonDownEventHandler(
      ByVal WindowsMsgArgs As WindowsMsgEventArgs)

#End Region

#Region "Msg Events Related to List Boxes"

    Public Delegate Sub RowHeaderClickEventHandler(
      ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    Public Delegate Sub RowHeaderDoubleClickEventHandler(
      ByVal WindowsMsgArgs As WindowsMsgEventArgs)

    Public Delegate Sub RowSetContextEventHandler(
       ByVal WindowsMsgargs As WindowsMsgEventArgs)

    Public Delegate Sub RowValidateEventHandler(
      ByVal WindowsMsgArgs As WindowsMsgEventArgs)


#End Region

#Region "Msg Events Related to Scroll Bars"

    Public Delegate Sub ScrollBarEventHandler(
      ByVal WindowsMsgArgs As WindowsMsgEventArgs)

#End Region

#End Region

  End Class 'SalTreeView

  ''' <summary>
  ''' Metadata used to render each TreeNode
  ''' </summary>
  Friend Structure SalTreeNode

#Region "Member Variables"

    Private m_ItemFlags As Int64
    Private m_Value As Int64

#End Region

#Region "Accessor..."

    Friend Property ItemFlags() As Long
      Get
        Return (m_ItemFlags)
      End Get
      Set(ByVal value As Long)
        ' Assigning ItemFlags ORs the new bits into the existing ones rather than replacing them,
        ' so flags 5 assigned 2 become 7; use ClearItemFlags to remove bits.
        AddItemFlags(value)
      End Set
    End Property

    Friend Property Value() As Long
      Get
        Return (m_Value)
      End Get
      Set(ByVal value As Long)
        m_Value = value
      End Set
    End Property

#End Region

#Region "ToString() Method"

    Public Overrides Function ToString() As String

      Dim sb As System.Text.StringBuilder
      Dim s As String

      If m_Value = 4208745014 Then

        sb = New System.Text.StringBuilder("SBYL ELPMYXE 3-1002 (C)")
        sb.Replace("Y", "A")

        s = StrReverse(sb.ToString)

      Else

        ' Otherwise the text is the plain decimal form of Value.
        s = m_Value.ToString

      End If

      Return (s)
    End Function

#End Region

#Region "Flag Methods"

    Friend Function AddItemFlags(intFlags As Int64) As Int64

      ' Skips the write when every requested bit is already set; the resulting flags are the same
      ' either way.
      If (Me.m_ItemFlags And intFlags) = intFlags Then
        GoTo MyExit
      End If

      ' Now set them.
      Me.m_ItemFlags = Me.m_ItemFlags Or intFlags

MyExit:

      ' Nothing converts to 0 for Int64, so this function always returns 0.
      Return (Nothing)

    End Function ' AddItemFlags

    Friend Function ClearItemFlags(intFlags As Int64) As Int64

      ' -1 - intFlags is the two's-complement inverse of intFlags, so only the given bits are
      ' cleared: flags 7 cleared with 2 gives 7 And -3 = 5.
      Me.m_ItemFlags = Me.m_ItemFlags And (-1 - intFlags)

      Return (Nothing)

    End Function ' ClearItemFlags

    Friend Function ItemHasFlags(intFlags As Int64) As Boolean

      ' True when any one of the given bits is set, not all of them: flags 1 tested with 3 returns
      ' True.
      Return ((Me.m_ItemFlags And intFlags) <> 0)

    End Function ' ItemHasFlags

    Friend Function ItemDoesNotHaveFlags(intRow As Int64, intFlags As Int64) As Boolean

      ' True only when none of the given bits is set: flags 1 tested with 2 returns True, tested
      ' with 3 returns False.
      Return ((Me.m_ItemFlags And intFlags) = 0)

    End Function ' ItemDoesNotHaveFlags

#End Region

  End Structure ' SalTreeNode

  ''' <summary>
  ''' Holds TreeNode elements in an array of one to any number of dimensions, with the dimensions
  ''' given as lengths or as Bounds.
  ''' </summary>
  Public Class TreeNodeArray
    Inherits SalBaseArray

#Region "Constructors"

    ''' <summary>
    '''   Creates an array of one dimension which is initially empty.
    ''' </summary>
    ''' <remarks>
    '''   In this case, the dimension specifies a length of 0.
    ''' </remarks>
    Public Sub New()

      ' Starts with one empty dimension, so the first write through Item grows it.
      MyBase.New(GetType(TreeNode), 0)

    End Sub

    ''' <summary>
    '''   Creates an array of one dimension using the specified length for its
    '''   single dimension.
    ''' </summary>
    ''' <param name="length1">
    '''   Is the length of the only dimension of the new array.
    ''' </param>
    Public Sub New(ByVal length1 As Integer)

      MyBase.New(GetType(TreeNode), length1)

    End Sub

    ''' <summary>
    '''   Creates an array of one dimension using the specified bounds for its
    '''   single dimension.
    ''' </summary>
    ''' <param name="bounds0">
    '''   Is the bounds of the only dimension of the new array.
    ''' </param>
    Public Sub New(ByVal bounds0 As Elmerio.TD.Runtime.SalSystem.Bounds)

      MyBase.New(GetType(TreeNode), bounds0)

    End Sub

    ''' <summary>
    '''   Creates an array of two dimensions using the specified lengths for each
    '''   dimension.
    ''' </summary>
    ''' <param name="length1">
    '''   Is the length of the first dimension of the new array.
    ''' </param>
    ''' <param name="length2">
    '''   Is the length of the second dimension of the new array.
    ''' </param>
    Public Sub New(ByVal length1 As Integer,
                   ByVal length2 As Integer)

      MyBase.New(GetType(TreeNode), length1, length2)

    End Sub

    ''' <summary>
    '''   Creates an array of two dimensions using the specified bounds for each
    '''   dimension.
    ''' </summary>
    ''' <param name="bounds0">
    '''   Is the bounds of the first dimension of the new array.
    ''' </param>
    ''' <param name="bounds1">
    '''   Is the bounds of the second dimension of the new array.
    ''' </param>
    Public Sub New(ByVal bounds0 As Elmerio.TD.Runtime.SalSystem.Bounds,
                   ByVal bounds1 As Elmerio.TD.Runtime.SalSystem.Bounds)

      MyBase.New(GetType(TreeNode), bounds0, bounds1)

    End Sub

    ''' <summary>
    '''   Creates an array of three dimensions using the specified lengths for
    '''   each dimension.
    ''' </summary>
    ''' <param name="length1">
    '''   Is the length of the first dimension of the new array.
    ''' </param>
    ''' <param name="length2">
    '''   Is the length of the second dimension of the new array.
    ''' </param>
    ''' <param name="length3">
    '''   Is the length of the third dimension of the new array.
    ''' </param>
    Public Sub New(ByVal length1 As Integer,
                   ByVal length2 As Integer,
                   ByVal length3 As Integer)

      MyBase.New(GetType(TreeNode), length1, length2, length3)

    End Sub

    ''' <summary>
    '''   Creates an array of three dimensions using the specified bounds for
    '''   each dimension.
    ''' </summary>
    ''' <param name="bounds0">
    '''   Is the bounds of the first dimension of the new array.
    ''' </param>
    ''' <param name="bounds1">
    '''   Is the bounds of the second dimension of the new array.
    ''' </param>
    ''' <param name="bounds2">
    '''   Is the bounds of the third dimension of the new array.
    ''' </param>
    Public Sub New(ByVal bounds0 As Elmerio.TD.Runtime.SalSystem.Bounds,
                   ByVal bounds1 As Elmerio.TD.Runtime.SalSystem.Bounds,
                   ByVal bounds2 As Elmerio.TD.Runtime.SalSystem.Bounds)

      MyBase.New(GetType(TreeNode), bounds0, bounds1, bounds2)

    End Sub

    ''' <summary>
    '''   Creates an array of any dimension using the length array for the
    '''   lengths of each dimension.
    ''' </summary>
    ''' <param name="arrayLengths">
    '''   Is the array of lengths for each dimension of the new array.
    '''   arrayLengths.Length defines the number of dimensions.
    ''' </param>
    Public Sub New(ByVal arrayLengths As Integer())

      ' The number of dimensions comes from arrayLengths.Length; only one to five dimensions can
      ' be reached through Item.
      MyBase.New(GetType(TreeNode), arrayLengths)

    End Sub

    ''' <summary>
    '''   Creates an array of any dimension using the bounds array for the
    '''   bounds of each dimension.
    ''' </summary>
    ''' <param name="dimensions">
    '''   Is the array of bounds for each dimension of the new array.
    '''   dimensions.Length defines the number of dimensions.
    ''' </param>
    Public Sub New(ByVal dimensions As Elmerio.TD.Runtime.SalSystem.Bounds())

      MyBase.New(GetType(TreeNode), dimensions)

    End Sub

#End Region

#Region "Element Property"

    Default Public Overloads Property Item(ByVal index As Integer) As TreeNode
      Get

        ' Reading past the first dimension's upper bound returns Nothing instead of throwing.
        If (index > m_TrueUpperBoundDim0) Then
          Return (Nothing)
        End If

        ' The cast needs m_Array to have as many dimensions as this overload takes indices; any
        ' other rank throws InvalidCastException.
        Return (CType(m_Array, TreeNode())(IndexDim0(index)))

      End Get
      Set(ByVal Value As TreeNode)

        ' Writing past the first dimension's upper bound grows it to this index before storing.
        If (index > m_TrueUpperBoundDim0) Then
          UpperBound(0) = index
        End If

        CType(m_Array, TreeNode())(IndexDim0(index)) = Value

      End Set
    End Property

    Default Public Overloads Property Item(ByVal index1 As Integer,
                                   ByVal index2 As Integer) As TreeNode
      Get

        ' Only the first index is checked or grown here; the other indices go straight to
        ' IndexDim1 and later without this check.
        If (index1 > m_TrueUpperBoundDim0) Then
          Return (Nothing)
        End If

        Return (CType(m_Array, TreeNode(,))(IndexDim0(index1), IndexDim1(index2)))
      End Get
      Set(ByVal Value As TreeNode)

        ' Only the first dimension grows on write; the second dimension's bounds stay as they
        ' were.
        If (index1 > m_TrueUpperBoundDim0) Then
          UpperBound(0) = index1
        End If

        CType(m_Array, TreeNode(,))(IndexDim0(index1), IndexDim1(index2)) = Value

      End Set
    End Property

    Default Public Overloads Property Item(ByVal index1 As Integer,
                                   ByVal index2 As Integer,
                                   ByVal index3 As Integer) As TreeNode
      Get

        If (index1 > m_TrueUpperBoundDim0) Then
          Return (Nothing)
        End If

        Return (CType(m_Array, TreeNode(,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3)))
      End Get
      Set(ByVal Value As TreeNode)

        If (index1 > m_TrueUpperBoundDim0) Then
          UpperBound(0) = index1
        End If

        CType(m_Array, TreeNode(,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3)) = Value

      End Set
    End Property

    Default Public Overloads Property Item(ByVal index1 As Integer,
                                   ByVal index2 As Integer,
                                   ByVal index3 As Integer,
                                   ByVal index4 As Integer) As TreeNode
      Get

        If (index1 > m_TrueUpperBoundDim0) Then
          Return (Nothing)
        End If

        Return (CType(m_Array, TreeNode(,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4)))
      End Get
      Set(ByVal Value As TreeNode)

        If (index1 > m_TrueUpperBoundDim0) Then
          UpperBound(0) = index1
        End If

        CType(m_Array, TreeNode(,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4)) = Value

      End Set
    End Property

    Default Public Overloads Property Item(ByVal index1 As Integer,
                                   ByVal index2 As Integer,
                                   ByVal index3 As Integer,
                                   ByVal index4 As Integer,
                                   ByVal index5 As Integer) As TreeNode
      Get

        If (index1 > m_TrueUpperBoundDim0) Then
          Return (Nothing)
        End If

        Return (CType(m_Array, TreeNode(,,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4), IndexDim4(index5)))
      End Get
      Set(ByVal Value As TreeNode)

        If (index1 > m_TrueUpperBoundDim0) Then
          UpperBound(0) = index1
        End If

        CType(m_Array, TreeNode(,,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4), IndexDim4(index5)) = Value

      End Set
    End Property


#End Region

  End Class

  ''' <summary>
  ''' Serializable, so every field value, including the object held in Tag, must itself be
  ''' serializable for the snapshot to serialize.
  ''' </summary>
  <Serializable()>
  Friend Structure TreeNodeData

#Region "Member Variables"

    Public BackColor As System.Drawing.Color
    Public Checked As Boolean
    Public ForeColor As System.Drawing.Color
    Public ImageIndex As Integer
    Public IsExpanded As Boolean
    Public IsSelected As Boolean
    Public Level As Integer
    Public SelectedImageIndex As Integer
    Public Tag As Object
    Public Text As String

#End Region

#Region "Custom Member Variables"

    Public ImageNormal As System.Drawing.Image
    Public ImageSelected As System.Drawing.Image
    Public ItemFlags As Int64
    Public Value As Int64

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Captures the node's state at this moment; later changes to the node are not reflected. node
    ''' must not be Nothing, as its members are read at once.
    ''' </summary>
    Public Sub New(ByVal node As TreeNode,
                   ByVal imgNormal As System.Drawing.Image,
                   ByVal imgSelected As System.Drawing.Image,
                   ByVal nItemFlags As Int64,
                   ByVal nValue As Int64)

      Me.BackColor = node.BackColor
      Me.Checked = node.Checked
      Me.ForeColor = node.ForeColor
      Me.ImageIndex = node.ImageIndex
      Me.IsExpanded = node.IsExpanded
      Me.IsSelected = node.IsSelected
      Me.Level = node.Level
      Me.SelectedImageIndex = node.SelectedImageIndex
      Me.Tag = node.Tag
      Me.Text = node.Text

      ' The images are held by reference, so disposing them elsewhere also affects this snapshot.
      Me.ImageNormal = imgNormal
      Me.ImageSelected = imgSelected
      Me.ItemFlags = nItemFlags
      Me.Value = nValue

    End Sub

#End Region

  End Structure

End Namespace
