Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows
''' <summary>
''' Element type is fixed to ISalWindow. Each indexer casts m_Array to an ISalWindow array of its
''' own rank, so that cast only succeeds when the array has that many dimensions.
''' </summary>
Public Class SalWindowArray
  Inherits SalBaseArray
#Region "Constructors"
  Public Sub New()
    MyBase.New(GetType(ISalWindow), 0)
  End Sub
  ''' <summary>
  ''' Pass one length or Bounds per dimension. The count passed must match the number of indices
  ''' later used on the indexer, or the cast there fails.
  ''' </summary>
  Public Sub New(ByVal length1 As Integer)
    MyBase.New(GetType(ISalWindow), length1)
  End Sub

  Public Sub New(ByVal bounds0 As Bounds)
    MyBase.New(GetType(ISalWindow), bounds0)
  End Sub
  Public Sub New(ByVal length1 As Integer, ByVal length2 As Integer)
    MyBase.New(GetType(ISalWindow), length1, length2)
  End Sub

  Public Sub New(ByVal bounds0 As Bounds, ByVal bounds1 As Bounds)
    MyBase.New(GetType(ISalWindow), bounds0, bounds1)
  End Sub
  Public Sub New(ByVal length1 As Integer, ByVal length2 As Integer, ByVal length3 As Integer)
    MyBase.New(GetType(ISalWindow), length1, length2, length3)
  End Sub

  Public Sub New(ByVal bounds0 As Bounds, ByVal bounds1 As Bounds, ByVal bounds2 As Bounds)
    MyBase.New(GetType(ISalWindow), bounds0, bounds1, bounds2)
  End Sub

  ''' <summary>
  ''' The array overloads let the rank be chosen at run time. Five is the highest rank any indexer
  ''' here can read or write.
  ''' </summary>
  Public Sub New(ByVal arrayLengths As Integer())
    MyBase.New(GetType(ISalWindow), arrayLengths)
  End Sub

  Public Sub New(ByVal dimensions As Bounds())
    MyBase.New(GetType(ISalWindow), dimensions)
  End Sub
#End Region
#Region "Indexer implementations"

#Region "Get/Set for array of ISalWindow"


#Region "1 Dimensional array of ISalWindow Indexer"
  ''' <summary>
  ''' Only the first index is compared with the true upper bound. Any other index goes straight to
  ''' its IndexDimN call without a check here.
  ''' </summary>
  Default Public Property Item(ByVal index As Integer) As ISalWindow
    Get
      'Beyond the TRUE upper bound of the array the GET returns an uninitialized value instead of expanding
      'the array.  This deviates from Sal semantics, but it allows the user to perform array bounds checking
      'on the GET and allocate memory only in the SET case.
      If index > m_TrueUpperBoundDim0 Then
        Return Nothing
      End If

      Return CType(m_Array, ISalWindow())(IndexDim0(index))
    End Get
    Set(value As ISalWindow)
      'Beyond the TRUE upper bound of the array the SET expands the array before assigning the element.
      If index > m_TrueUpperBoundDim0 Then
        'Array needs to be redimmed.
        UpperBound(0) = index
      End If

      ' Keep the cast after the resize, so it reads whatever array UpperBound(0) left in m_Array.
      ' Casting before the check could write into the array the resize replaced.
      CType(m_Array, ISalWindow())(IndexDim0(index)) = value
    End Set
  End Property
#End Region
#Region "2 Dimensional array of ISalWindow Indexer"
  ''' <summary>
  ''' Only index1 is checked and only dimension 0 grows. index2 is never compared with a bound in
  ''' this property.
  ''' </summary>
  Default Public Property Item(ByVal index1 As Integer, ByVal index2 As Integer) As ISalWindow
    Get
      'Beyond the TRUE upper bound of the array the GET returns an uninitialized value instead of expanding
      'the array.  This deviates from Sal semantics, but it allows the user to perform array bounds checking
      'on the GET and allocate memory only in the SET case.
      If index1 > m_TrueUpperBoundDim0 Then
        Return Nothing
      End If

      Return CType(m_Array, ISalWindow(,))(IndexDim0(index1), IndexDim1(index2))
    End Get
    Set(value As ISalWindow)
      'Beyond the TRUE upper bound of the array the SET expands the array before assigning the element.
      If index1 > m_TrueUpperBoundDim0 Then
        'Array needs to be redimmed.
        UpperBound(0) = index1
      End If

      ' As in the one-index Set, the cast must stay after the resize of dimension 0.
      CType(m_Array, ISalWindow(,))(IndexDim0(index1), IndexDim1(index2)) = value
    End Set
  End Property
#End Region
#Region "3 Dimensional array of ISalWindow Indexer"
  ''' <summary>
  ''' Same rule for ranks 3 to 5: only the first index is bounds-checked or grown, and every Set
  ''' casts only after the resize.
  ''' </summary>
  Default Public Property Item(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer) As ISalWindow
    Get
      'Beyond the TRUE upper bound of the array the GET returns an uninitialized value instead of expanding
      'the array.  This deviates from Sal semantics, but it allows the user to perform array bounds checking
      'on the GET and allocate memory only in the SET case.
      If index1 > m_TrueUpperBoundDim0 Then
        Return Nothing
      End If

      Return CType(m_Array, ISalWindow(,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3))
    End Get
    Set(value As ISalWindow)
      'Beyond the TRUE upper bound of the array the SET expands the array before assigning the element.
      If index1 > m_TrueUpperBoundDim0 Then
        'Array needs to be redimmed.
        UpperBound(0) = index1
      End If

      CType(m_Array, ISalWindow(,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3)) = value
    End Set
  End Property
#End Region
#Region "4 Dimensional array of ISalWindow Indexer"
  Default Public Property Item(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, ByVal index4 As Integer) As ISalWindow
    Get
      'Beyond the TRUE upper bound of the array the GET returns an uninitialized value instead of expanding
      'the array.  This deviates from Sal semantics, but it allows the user to perform array bounds checking
      'on the GET and allocate memory only in the SET case.
      If index1 > m_TrueUpperBoundDim0 Then
        Return Nothing
      End If

      Return CType(m_Array, ISalWindow(,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4))
    End Get
    Set(value As ISalWindow)
      'Beyond the TRUE upper bound of the array the SET expands the array before assigning the element.
      If index1 > m_TrueUpperBoundDim0 Then
        'Array needs to be redimmed.
        UpperBound(0) = index1
      End If

      CType(m_Array, ISalWindow(,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4)) = value
    End Set
  End Property
#End Region
#Region "5 Dimensional array of ISalWindow Indexer"
  Default Public Property Item(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, ByVal index4 As Integer, ByVal index5 As Integer) As ISalWindow
    Get
      'Beyond the TRUE upper bound of the array the GET returns an uninitialized value instead of expanding
      'the array.  This deviates from Sal semantics, but it allows the user to perform array bounds checking
      'on the GET and allocate memory only in the SET case.
      If index1 > m_TrueUpperBoundDim0 Then
        Return Nothing
      End If

      Return CType(m_Array, ISalWindow(,,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4), IndexDim4(index5))
    End Get
    Set(value As ISalWindow)
      'Beyond the TRUE upper bound of the array the SET expands the array before assigning the element.
      If index1 > m_TrueUpperBoundDim0 Then
        'Array needs to be redimmed.
        UpperBound(0) = index1
      End If

      CType(m_Array, ISalWindow(,,,,))(IndexDim0(index1), IndexDim1(index2), IndexDim2(index3), IndexDim3(index4), IndexDim4(index5)) = value
    End Set
  End Property
#End Region
#End Region
#End Region
End Class
End Namespace
