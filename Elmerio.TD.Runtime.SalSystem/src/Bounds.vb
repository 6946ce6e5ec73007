' Array Bounds support for SAL.
Public Structure Bounds

  Public Property Lower() As Integer
    Get
      Return _lower
    End Get
    Set(ByVal value As Integer)
      _lower = value
    End Set
  End Property

  Public Property Upper() As Integer
    Get
      Return _upper
    End Get
    Set(ByVal value As Integer)
      _upper = value
    End Set
  End Property


  ' Removed default parameter values, won't compile with generics otherwise for .NET 1.0
  Public Sub New(ByVal lower As Long, ByVal upper As Long)
    ' If Upper is signed 32 bit it should be written as (-)2,147,483,648.
    If Not upper = 2147483648L Then
      ' Any other Long outside the Integer range makes CInt throw OverflowException.
      _upper = CInt(upper)
    Else
      ' 2147483648 is one past Integer.MaxValue; it is stored as -1 instead of overflowing.
      _upper = -1
    End If
    _lower = CInt(lower)
  End Sub

  ' Parameter overloads -- in the absence of default parameters.
  Public Sub New(ByVal lower As Integer, ByVal upper As Long)
    ' If Upper is signed 32 bit it should be written as (-)2,147,483,648.
    If Not upper = 2147483648L Then
      _upper = CInt(upper)
    Else
      _upper = -1
    End If
    _lower = lower
  End Sub

  ' Parameter overloads -- in the absence of default parameters.
  Public Sub New(ByVal lower As Long, ByVal upper As Integer)
    ' An Integer upper cannot hold 2147483648, so no check is made; a lower outside the Integer
    ' range still overflows.
    _lower = CInt(lower)
    _upper = upper
  End Sub
  Public Sub New(ByVal lower As Integer, ByVal upper As Integer)
    _lower = lower
    _upper = upper
  End Sub

  ' Fields
  Private _lower As Integer
  Private _upper As Integer
End Structure
