' Converts loosely typed message parameters held as Object into Boolean, SalDecimal, Long, window,
' string and Integer values. Inputs that cannot be converted are logged as warnings through
' SalTrace and get a neutral default instead of throwing. Equals treats Nothing and a boxed
' Integer 0 as equal, and ToWindow and ToHString use it to stay silent when passed a zero. Every
' ToInt overload for numeric types ends in the Long overload, which wraps values into the 32-bit
' range.
Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows
Public Class SalMsgUtils
  ''' <summary>
  ''' The private constructor blocks instances, so callers only use the shared members.
  ''' </summary>
  Private Sub New()
  End Sub

  Public Shared Function ToBool(ByVal MessageParam As Object) As Boolean
    ' Nothing is logged and yields False.
    If MessageParam Is Nothing Then
      SalTrace.WriteLine(NameOf(SalMsgUtils), NameOf(ToBool), "Object to convert to boolean is null.", TraceLevel.Warning)
      Return False
    End If

    'MSG_PARAM Type,      Possible Values,      New Nummeric Type
    '------------------------------------------------------------------------------------
    '---- Any number or number array
    ' Number              Value                   0 -> False, else True
    ' DateType            X date                  System.DateTime
    ' DateType array      X date array            System.DateTime array
    ' Time                00:00:00 -> 23:59:59    SalTime
    ' Time array          00:00:00 -> 23:59:59    SalTime array
    '---- Other Sal native types (not possible to check for this run-time)
    ' Window/Control      HWND                    ISalWindow
    ' HString HANDLE      hstr handle id          0 -> False, else True
    '---- Other .NET types (not possible to check for these run-time)
    ' Boolean Type        TRUE or FALSE           Boolean "!", Not used
    ' SalDecimal          number                  SalDecimal

    If TypeOf MessageParam Is Integer Or TypeOf MessageParam Is Long Or TypeOf MessageParam Is Decimal Then
      Return Not CDec(MessageParam) = 0
    End If
    If TypeOf MessageParam Is Boolean Then
      Return CBool(MessageParam)
    End If
    If TypeOf MessageParam Is SalDecimal Then
      Return Not DirectCast(MessageParam, SalDecimal).Value = 0
    End If
    ' Any non-null string or window counts as True, so even an empty string yields True.
    If TypeOf MessageParam Is String OrElse TypeOf MessageParam Is ISalWindow Then
      Return MessageParam IsNot Nothing
    End If
    ' Other types, such as Double, Short or DateTime, fall through to False without any warning.
    Return False
  End Function

  Public Shared Function ToDecimal(ByVal messageParam As Object) As SalDecimal
    If TypeOf messageParam Is SalDecimal Then
      Return DirectCast(messageParam, SalDecimal)
    End If
    If TypeOf messageParam Is Decimal Then
      Return CDec(messageParam)
    End If
    If TypeOf messageParam Is Long Then
      Return CLng(messageParam)
    End If
    If TypeOf messageParam Is Integer Then
      Return New SalDecimal(DirectCast(messageParam, Integer))
    End If

    ' Nothing also reaches this point, because TypeOf is False for Nothing.
    SalTrace.WriteLine(NameOf(SalMsgUtils), NameOf(ToDecimal), "Cannot convert a non-number to a SalDecimal.", TraceLevel.Warning)
    Return 0
  End Function

  Public Shared Function ToLong(ByVal MessageParam As Object) As Long
    If MessageParam Is Nothing Then
      SalTrace.WriteLine(NameOf(SalMsgUtils), NameOf(ToLong), "Object to convert to Long is null.", TraceLevel.Warning)
      Return 0
    End If

    If TypeOf MessageParam Is Integer OrElse TypeOf MessageParam Is Long OrElse TypeOf MessageParam Is Decimal Then
      ' CLng rounds a Decimal to the nearest even integer, so 2.5 gives 2. It throws
      ' OverflowException for values outside the Long range, and nothing here catches it.
      Return CLng(MessageParam)
    End If
    If TypeOf MessageParam Is SalDecimal Then
      Dim myDecimal As SalDecimal = CType(MessageParam, SalDecimal)
      ' A null SalDecimal maps to 0 without logging.
      If myDecimal.IsNull Then
        Return 0
      End If

      Return CLng(myDecimal.Value)
    End If
    ' A window has no numeric form here, so it yields 0.
    If TypeOf MessageParam Is ISalWindow Then
      Return 0
    End If
    If TypeOf MessageParam Is Boolean Then
      If CBool(MessageParam) Then
        Return 1
      Else
        Return 0
      End If
    End If

    SalTrace.WriteLine(NameOf(SalMsgUtils), NameOf(ToLong), "Cannot convert a non-number or non-window to a long.", TraceLevel.Warning)
    Return 0
  End Function

  Public Shared Function ToWindow(ByVal MessageParam As Object) As ISalWindow
    If TypeOf MessageParam Is ISalWindow Then
      Return CType(MessageParam, ISalWindow)
    Else
      ' A boxed Integer 0 or Nothing is accepted silently as "no window". A boxed Long 0 is not an
      ' Integer, so it is logged.
      If Not Equals(MessageParam, 0) Then
        ' invalid call - not able to convert; warning/error
        SalTrace.WriteLine(NameOf(SalMsgUtils), NameOf(ToWindow), "ToWindow passed an argument that is not of type ISalWindow.", TraceLevel.Warning)
      End If

      ' invalid call - not able to convert; warning/error
      Return Nothing
    End If
  End Function

  Public Shared Function ToHString(ByVal MessageParam As Object) As String
    If TypeOf MessageParam Is String Then
      Return CType(MessageParam, String)
    Else
      If Not Equals(MessageParam, 0) Then
        ' invalid call - not able to convert; warning/error
        SalTrace.WriteLine(NameOf(SalMsgUtils), NameOf(ToWindow), "ToString passed an argument that is not of type String.", TraceLevel.Warning)
      End If

      ' invalid call - not able to convert; warning/error
      Return String.Empty
    End If
  End Function


  ''' <summary>
  ''' The argument is returned unchanged, typed as Object.
  ''' </summary>
  Public Shared Function WindowHandleToNumber(ByVal MessageParam As ISalWindow) As Object
    Return MessageParam
  End Function

  Public Shared Function HStringToNumber(ByVal MessageParam As String) As Object
    Return MessageParam
  End Function

  Public Shared Function Equals(ByVal MessageParam1 As Object, ByVal MessageParam2 As Object) As Boolean
    ' Handle explicit comparisons in the case of one window/control handle is 0123456789h (SAL literal 0)
    ' Only Integers can be compared on both sides
    If TypeOf MessageParam1 Is Integer And TypeOf MessageParam2 Is Integer Then
      ' Two Integers are compared by value, because boxed copies are never the same reference.
      Return CInt(MessageParam1) = CInt(MessageParam2)
    End If
    ' Two Nothing values, or two references to the same object, are equal.
    If MessageParam1 Is MessageParam2 Then
      Return True
    End If
    ' Nothing equals Integer 0, so the SAL null handle matches a literal 0.
    If MessageParam1 Is Nothing And TypeOf MessageParam2 Is Integer Then
      Return CInt(MessageParam2) = 0
    End If
    If MessageParam2 Is Nothing And TypeOf MessageParam1 Is Integer Then
      Return CInt(MessageParam1) = 0
    End If
    Return False
  End Function

  ''' <summary>
  ''' This is 2^32 and is used by ToInt(Long) to wrap a Long into the Integer range.
  ''' </summary>
  Private Const TwoToThe32nd As Long = 4294967296

  Public Shared Function ToInt(ByVal mySalDecimal As SalDecimal) As Integer
    If mySalDecimal.IsNull Then
      Return 0
    End If

    ' Fix truncates toward zero, so -2.7 becomes -2 before the value is wrapped to 32 bits.
    Try
      Return ToInt(CLng(Fix(mySalDecimal.Value)))
    Catch invalOpException As Exception
      SalTrace.WriteLine(NameOf(SalMsgUtils), NameOf(ToInt), "Failed to convert the Decimal: " & mySalDecimal.Value.ToString & " to a Long due to numeric overflow.", TraceLevel.Error)
      Return 0
    End Try
  End Function

  Public Shared Function ToInt(ByVal myDecimal As Decimal) As Integer
    Try
      ' This overload uses the same truncation and overflow handling as the SalDecimal overload,
      ' without the null check.
      Return ToInt(CLng(Fix(myDecimal)))
    Catch invalOpException As Exception
      SalTrace.WriteLine(NameOf(SalMsgUtils), NameOf(ToInt), "Failed to convert the Decimal: " & myDecimal.ToString & " to a Long due to numeric overflow.", TraceLevel.Error)
      Return 0
    End Try
  End Function

  Public Shared Function ToInt(ByVal mySalLong As SalLong) As Integer
    ' A null SalLong maps to 0.
    If mySalLong.IsNull Then
      Return 0
    End If
    Return ToInt(mySalLong.Value)
  End Function

  Public Shared Function ToInt(ByVal myBoolean As Boolean) As Integer
    If myBoolean = True Then
      Return 1
    End If
    Return 0
  End Function

  Public Shared Function ToInt(ByVal myLong As Long) As Integer
    ' VB Mod keeps the dividend's sign, so balance lies strictly between -2^32 and 2^32. For
    ' example, 4294967297 leaves 1.
    Dim balance As Long = myLong Mod TwoToThe32nd
    If balance > Integer.MaxValue Then
      ' Values above Integer.MaxValue wrap to negative numbers: 3000000000 - 4294967296 =
      ' -1294967296.
      Return CInt(0 - (TwoToThe32nd - balance))
    End If
    If balance < Integer.MinValue Then
      ' Values below Integer.MinValue wrap to positive numbers: -3000000000 + 4294967296 =
      ' 1294967296.
      Return CInt(TwoToThe32nd + balance)
    End If
    Return CInt(balance)
  End Function

End Class
End Namespace
