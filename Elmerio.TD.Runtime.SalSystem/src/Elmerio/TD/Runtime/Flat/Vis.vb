' Routes array operations to Vis-prefixed methods on the array objects, and declares the shared
' types that a late-bound variable and expression evaluator builds on. Each forwarding function in
' Vis first checks for Nothing, writes a warning through SalTrace and returns a neutral value (0
' or False), so a null argument shows up in the trace rather than as an exception. Functions
' taking SalBaseArray pick a concrete array type with TypeOf tests in a fixed order, while the
' typed overloads let the compiler choose by the argument's declared type. The rest of the file
' defines the window lookup interface hierarchy, a data dictionary contract, numeric codes for
' tokens, expressions, operators, statements and data types, and delegates that read a value from
' a window within a given context.
Imports Elmerio.TD.Runtime.SalSystem
Namespace Global.Elmerio.TD.Runtime.Flat
''' <summary>
''' Holds only Shared members; its only constructor is private, so no outside code can create a Vis,
''' and NotInheritable keeps it from being subclassed.
''' </summary>
Public NotInheritable Class Vis
    Private Sub New()
    End Sub

#Region ""

    ''' <summary>
    ''' The result comes straight from VisArrayAppend on obj; a null obj yields 0, which a caller
    ''' cannot tell apart from a 0 returned by the array itself except through the trace warning.
    ''' </summary>
    Public Overloads Shared Function ArrayAppend(obj as SalBaseArray, arg1 as SalBaseArray, arg2 as Long) as Long
        If obj Is Nothing Then
             SalTrace.WriteLine("Vis", "ArrayAppend", "Object is null", Diagnostics.TraceLevel.Warning)
            Return  0
        Else
             Return obj.VisArrayAppend (arg1, arg2)
        End If
    End Function

    ''' <summary>
    ''' Same null-guard shape as ArrayAppend; obj is the array the call is made on, arg1 is the
    ''' other array handed to VisArrayCopy, and arg2 passes through unchanged.
    ''' </summary>
    Public Overloads Shared Function ArrayCopy(obj as SalBaseArray, arg1 as SalBaseArray, arg2 as Long) as Long
        If obj Is Nothing Then
             SalTrace.WriteLine("Vis", "ArrayCopy", "Object is null", Diagnostics.TraceLevel.Warning)
            Return  0
        Else
             Return obj.VisArrayCopy (arg1, arg2)
        End If
    End Function

    ''' <summary>
    ''' Both Long arguments go to VisArrayDeleteItem untouched; no range check happens here, so any
    ''' bounds handling belongs to the array class.
    ''' </summary>
    Public Overloads Shared Function ArrayDeleteItem(obj as SalBaseArray, arg1 as Long, arg2 as Long) as Long
        If obj Is Nothing Then
             SalTrace.WriteLine("Vis", "ArrayDeleteItem", "Object is null", Diagnostics.TraceLevel.Warning)
            Return  0
        Else
             Return obj.VisArrayDeleteItem (arg1, arg2)
        End If
    End Function

    ''' <summary>
    ''' Dispatch is by runtime type: SalDateArray is tested before SalArray(Of SalDate), and the
    ''' first matching branch wins, so an object that passes both tests takes the SalDateArray call.
    ''' Any other non-null array type returns False without writing a trace line, unlike the null
    ''' case.
    ''' </summary>
    Public Overloads Shared Function ArrayFillDateTime(obj as SalBaseArray, arg1 as SalDate, arg2 as Long) as Boolean
        If obj Is Nothing Then
             SalTrace.WriteLine("Vis", "ArrayFillDateTime", "Object is null", Diagnostics.TraceLevel.Warning)
            Return   false
        ElseIf TypeOf obj Is SalDateArray Then
             Return  CType(obj, SalDateArray).VisArrayFillDateTime (arg1, arg2)
        ElseIf TypeOf obj Is SalArray(Of SalDate) Then
             Return  CType(obj, SalArray(Of SalDate)).VisArrayFillDateTime (arg1, arg2)
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' This overload, typed SalBaseArray, calls VisArrayFillNumber directly on the base type
    ''' instead of testing concrete types the way ArrayFillDateTime and ArrayFillString do.
    ''' </summary>
    Public Overloads Shared Function ArrayFillNumber(obj as SalBaseArray, arg1 as SalDecimal, arg2 as Long) as Boolean
        If obj Is Nothing Then
             SalTrace.WriteLine("Vis", "ArrayFillNumber", "Object is null", Diagnostics.TraceLevel.Warning)
            Return   false
        Else
             Return  obj.VisArrayFillNumber (arg1, arg2)
         End If
    End Function


    ''' <summary>
    ''' The compiler picks among the ArrayFillNumber overloads by the argument's declared type. A
    ''' SalNumericArray(Of SalDecimal) variable binds here, while the same object held in a
    ''' SalBaseArray variable binds to the version above.
    ''' </summary>
    Public Overloads Shared Function ArrayFillNumber(obj as SalNumericArray(Of SalDecimal), arg1 as SalDecimal, arg2 as Long) as Boolean
        If obj Is Nothing Then
             SalTrace.WriteLine("Vis", "ArrayFillNumber", "Object is null", Diagnostics.TraceLevel.Warning)
            Return   false
        Else
             Return  obj.VisArrayFillNumber (arg1, arg2)
         End If
    End Function


    ''' <summary>
    ''' The SalLong overloads take a SalLong fill value; a SalLongArray variable lands here, and a
    ''' SalNumericArray(Of SalLong) variable lands in the next overload.
    ''' </summary>
    Public Overloads Shared Function ArrayFillNumber(obj as SalLongArray, arg1 as SalLong, arg2 as Long) as Boolean
        If obj Is Nothing Then
             SalTrace.WriteLine("Vis", "ArrayFillNumber", "Object is null", Diagnostics.TraceLevel.Warning)
            Return   false
        Else
             Return  obj.VisArrayFillNumber (arg1, arg2)
         End If
    End Function


    Public Overloads Shared Function ArrayFillNumber(obj as SalNumericArray(Of SalLong), arg1 as SalLong, arg2 as Long) as Boolean
        If obj Is Nothing Then
             SalTrace.WriteLine("Vis", "ArrayFillNumber", "Object is null", Diagnostics.TraceLevel.Warning)
            Return   false
        Else
             Return  obj.VisArrayFillNumber (arg1, arg2)
         End If
    End Function


    ''' <summary>
    ''' Mirrors ArrayFillDateTime for strings: StringArray is tested first, then SalArray(Of
    ''' String), and any other type gives False with no trace entry.
    ''' </summary>
    Public Overloads Shared Function ArrayFillString(obj as SalBaseArray, arg1 as String, arg2 as Long) as Boolean
        If obj Is Nothing Then
             SalTrace.WriteLine("Vis", "ArrayFillString", "Object is null", Diagnostics.TraceLevel.Warning)
            Return   false
        ElseIf TypeOf obj Is StringArray Then
             Return  CType(obj, StringArray).VisArrayFillString (arg1, arg2)
        ElseIf TypeOf obj Is SalArray(Of String) Then
             Return  CType(obj, SalArray(Of String)).VisArrayFillString (arg1, arg2)
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Returns whatever VisArrayFindDateTime returns. A 0 covers both a null array and an array of
    ''' an unhandled type, so 0 alone does not show that a search actually ran.
    ''' </summary>
    Public Overloads Shared Function ArrayFindDateTime(obj as SalBaseArray, arg1 as SalDate) as Long
        If obj Is Nothing Then
             SalTrace.WriteLine("Vis", "ArrayFindDateTime", "Object is null", Diagnostics.TraceLevel.Warning)
            Return  0
        ElseIf TypeOf obj Is SalDateArray Then
             Return  CType(obj, SalDateArray).VisArrayFindDateTime (arg1)
        ElseIf TypeOf obj Is SalArray(Of SalDate) Then
             Return  CType(obj, SalArray(Of SalDate)).VisArrayFindDateTime (arg1)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Three concrete types are tried in order: SalNumberArray, SalNumericArray(Of SalDecimal),
    ''' then SalNumericArray(Of SalLong). Every branch passes the same SalDecimal search value.
    ''' </summary>
    Public Overloads Shared Function ArrayFindNumber(obj as SalBaseArray, arg1 as SalDecimal) as Long
        If obj Is Nothing Then
             SalTrace.WriteLine("Vis", "ArrayFindNumber", "Object is null", Diagnostics.TraceLevel.Warning)
            Return  0
        ElseIf TypeOf obj Is SalNumberArray Then
             Return  CType(obj, SalNumberArray).VisArrayFindNumber (arg1)
        ElseIf TypeOf obj Is SalNumericArray(Of SalDecimal) Then
             Return  CType(obj, SalNumericArray(Of SalDecimal)).VisArrayFindNumber (arg1)
        ElseIf TypeOf obj Is SalNumericArray(Of SalLong) Then
             Return  CType(obj, SalNumericArray(Of SalLong)).VisArrayFindNumber (arg1)
        Else
            Return 0
        End If
    End Function

    Public Overloads Shared Function ArrayFindString(obj as SalBaseArray, arg1 as String) as Long
        If obj Is Nothing Then
             SalTrace.WriteLine("Vis", "ArrayFindString", "Object is null", Diagnostics.TraceLevel.Warning)
            Return  0
        ElseIf TypeOf obj Is StringArray Then
             Return  CType(obj, StringArray).VisArrayFindString (arg1)
        ElseIf TypeOf obj Is SalArray(Of String) Then
             Return  CType(obj, SalArray(Of String)).VisArrayFindString (arg1)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Like ArrayDeleteItem, the two Long arguments go unchecked to VisArrayInsertItem on the base
    ''' type.
    ''' </summary>
    Public Overloads Shared Function ArrayInsertItem(obj as SalBaseArray, arg1 as Long, arg2 as Long) as Long
        If obj Is Nothing Then
             SalTrace.WriteLine("Vis", "ArrayInsertItem", "Object is null", Diagnostics.TraceLevel.Warning)
            Return  0
        Else
             Return obj.VisArrayInsertItem (arg1, arg2)
        End If
    End Function

    ''' <summary>
    ''' The ArraySort overloads differ only in parameter type, and each forwards arg1 to the
    ''' matching VisArraySort. Which one runs is fixed at compile time by the declared type of the
    ''' variable passed, so a caller holding an array only as SalBaseArray must use the
    ''' three-argument version below.
    ''' </summary>
    Public Overloads Shared Function ArraySort(obj as LongArray, arg1 as Long) as Long
        If obj Is Nothing Then
             SalTrace.WriteLine("Vis", "ArraySort", "Object is null", Diagnostics.TraceLevel.Warning)
            Return  0
        Else
             Return  obj.VisArraySort (arg1)
         End If
    End Function

    Public Overloads Shared Function ArraySort(obj as SalNumericArray(Of Long), arg1 as Long) as Long
        If obj Is Nothing Then
             SalTrace.WriteLine("Vis", "ArraySort", "Object is null", Diagnostics.TraceLevel.Warning)
            Return  0
        Else
             Return  obj.VisArraySort (arg1)
         End If
    End Function

    Public Overloads Shared Function ArraySort(obj as DecimalArray, arg1 as Long) as Long
        If obj Is Nothing Then
             SalTrace.WriteLine("Vis", "ArraySort", "Object is null", Diagnostics.TraceLevel.Warning)
            Return  0
        Else
             Return  obj.VisArraySort (arg1)
         End If
    End Function

    Public Overloads Shared Function ArraySort(obj as SalNumericArray(Of Decimal), arg1 as Long) as Long
        If obj Is Nothing Then
             SalTrace.WriteLine("Vis", "ArraySort", "Object is null", Diagnostics.TraceLevel.Warning)
            Return  0
        Else
             Return  obj.VisArraySort (arg1)
         End If
    End Function

    Public Overloads Shared Function ArraySort(obj as SalLongArray, arg1 as Long) as Long
        If obj Is Nothing Then
             SalTrace.WriteLine("Vis", "ArraySort", "Object is null", Diagnostics.TraceLevel.Warning)
            Return  0
        Else
             Return  obj.VisArraySort (arg1)
         End If
    End Function

    Public Overloads Shared Function ArraySort(obj as SalNumericArray(Of SalLong), arg1 as Long) as Long
        If obj Is Nothing Then
             SalTrace.WriteLine("Vis", "ArraySort", "Object is null", Diagnostics.TraceLevel.Warning)
            Return  0
        Else
             Return  obj.VisArraySort (arg1)
         End If
    End Function

    Public Overloads Shared Function ArraySort(obj as SalDecimalArray, arg1 as Long) as Long
        If obj Is Nothing Then
             SalTrace.WriteLine("Vis", "ArraySort", "Object is null", Diagnostics.TraceLevel.Warning)
            Return  0
        Else
             Return  obj.VisArraySort (arg1)
         End If
    End Function

    Public Overloads Shared Function ArraySort(obj as SalNumericArray(Of SalDecimal), arg1 as Long) as Long
        If obj Is Nothing Then
             SalTrace.WriteLine("Vis", "ArraySort", "Object is null", Diagnostics.TraceLevel.Warning)
            Return  0
        Else
             Return  obj.VisArraySort (arg1)
         End If
    End Function

    Public Overloads Shared Function ArraySort(obj as SalDateArray, arg1 as Long) as Long
        If obj Is Nothing Then
             SalTrace.WriteLine("Vis", "ArraySort", "Object is null", Diagnostics.TraceLevel.Warning)
            Return  0
        Else
             Return  obj.VisArraySort (arg1)
         End If
    End Function


    ''' <summary>
    ''' Takes SalArray(Of DateTime), while the three-argument version tests SalArray(Of Date). In
    ''' Visual Basic, Date and DateTime name the same type, so both paths reach the same
    ''' VisArraySort.
    ''' </summary>
    Public Overloads Shared Function ArraySort(obj as SalArray(Of DateTime), arg1 as Long) as Long
        If obj Is Nothing Then
             SalTrace.WriteLine("Vis", "ArraySort", "Object is null", Diagnostics.TraceLevel.Warning)
            Return  0
        Else
             Return  obj.VisArraySort (arg1)
         End If
    End Function

    Public Overloads Shared Function ArraySort(obj as StringArray, arg1 as Long) as Long
        If obj Is Nothing Then
             SalTrace.WriteLine("Vis", "ArraySort", "Object is null", Diagnostics.TraceLevel.Warning)
            Return  0
        Else
             Return  obj.VisArraySort (arg1)
         End If
    End Function

    Public Overloads Shared Function ArraySort(obj as SalArray(Of String), arg1 as Long) as Long
        If obj Is Nothing Then
             SalTrace.WriteLine("Vis", "ArraySort", "Object is null", Diagnostics.TraceLevel.Warning)
            Return  0
        Else
             Return  obj.VisArraySort (arg1)
         End If
    End Function

    ''' <summary>
    ''' Runtime dispatch over nine array types, tried in the order written; the first TypeOf test
    ''' that matches decides which VisArraySort runs, and nSortOrder is passed through. A non-null
    ''' array that matches none of them returns 0 with no trace entry.
    ''' </summary>
    Public Overloads Shared Function ArraySort(obj as SalBaseArray, nSortOrder as Long, nDataType as Long) as Long
        If obj Is Nothing Then
             SalTrace.WriteLine("Vis", "ArraySort", "Object is null", Diagnostics.TraceLevel.Warning)
            Return   0
        ElseIf TypeOf obj Is SalArray (OF String) Then
            Return  CType(obj, SalArray (OF String)).VisArraySort (nSortOrder)
        ElseIf TypeOf obj Is SalArray (Of Boolean) Then
            Return  CType(obj, SalArray (OF Boolean)).VisArraySort (nSortOrder)
        ElseIf TypeOf obj Is SalArray (OF Integer) Then
            Return  CType(obj, SalArray (OF Integer)).VisArraySort (nSortOrder)
        ElseIf TypeOf obj Is SalArray (OF Long) Then
            Return  CType(obj, SalArray (OF Long)).VisArraySort (nSortOrder)
        ElseIf TypeOf obj Is SalArray (OF Double) Then
            Return  CType(obj, SalArray (OF Double)).VisArraySort (nSortOrder)
        ElseIf TypeOf obj Is SalArray (OF Date) Then
            Return  CType(obj, SalArray (OF Date)).VisArraySort (nSortOrder)
        ElseIf TypeOf obj Is SalArray (OF SalDate) Then
            ' SalArray(Of SalDate) needs its own test next to SalArray(Of Date) because generic
            ' instantiations over different type arguments are unrelated types, so neither test
            ' ever matches the other.
            Return  CType(obj, SalArray (OF SalDate)).VisArraySort (nSortOrder)
        ElseIf TypeOf obj Is SalNumericArray (OF SalDecimal) Then
            Return  CType(obj, SalNumericArray (OF SalDecimal)).VisArraySort (nSortOrder)
        ElseIf TypeOf obj Is SalNumericArray (OF SalLong) Then
            Return  CType(obj, SalNumericArray (OF SalLong)).VisArraySort (nSortOrder)
        Else
            Return 0
       End If
    End Function

#End Region

    ''' Free one message Button
    Shared Function MessageFreeButton(ByVal obj As Object) As Boolean

        '' check for valid Obj
        If (obj Is Nothing) Then
            '' trace warning if operation on invalid window
            SalTrace.WriteLine("Vis", "MessageFreeButton", "Object is null", Diagnostics.TraceLevel.Warning)
            ' A null argument is the only case reported as failure; the button object itself is
            ' not examined or changed here.
            Return (False)
        End If

        ' Any non-null object, of any type, yields True.
        Return True
    End Function

    ''' <summary>
    ''' Forwards all three arguments to SalFile.VisProfileEnumStrings with no null check of its own,
    ''' so the handling of a null array is left to SalFile.
    ''' </summary>
    Public Overloads Shared Function VisProfileEnumStrings(ByVal arg1 As String, ByVal arg2 As String, ByVal arg3 As SalArray(Of String)) As Long
        Return SalFile.VisProfileEnumStrings(arg1, arg2, arg3)
    End Function

    ''' <summary>
    ''' Both strings are evaluated by the caller before the call, unlike the If(condition, a, b)
    ''' operator, which evaluates only the chosen one. StrChoose(True, "a", "b") gives "a", and
    ''' StrChoose(False, "a", "b") gives "b".
    ''' </summary>
    Public Shared Function StrChoose(ByVal choice As Boolean, ByVal arg1 As String, ByVal arg2 As String) As String
        If choice Then Return arg1
        Return arg2
    End Function
End Class

''' <summary>
''' Adds no members to Exception, so its only role is as a distinct type that a Catch clause can
''' match on.
''' </summary>
Public Class SalQuitException
    Inherits Exception
End Class

''' <summary>
''' Friend, so it is visible only inside this assembly. As a Structure, each assignment copies its
''' fields, and a default instance has null strings and stack, 0 for lastMsgNum and False for
''' isAbort.
''' </summary>
Friend Structure LastExceptionInfo
    Friend lastWindowName As String
    Friend lastMsgNum As Long
    Friend Message As String
    Friend stack As SalArray(Of String)
    Friend isAbort As Boolean
End Structure
End Namespace
''' <summary>
''' Through IVarLookupParent and IVarLookupWindow it also carries GetParent, GetMDI and the LateGet
''' and LateSet members, and it adds form-wide get and set by member name.
''' </summary>
Public Interface IVarLookupTopLevel
    Inherits IVarLookupParent
    Function GetFromAnyForm(ByVal memberName As String) As Object
    Sub SetOnAnyForm(ByVal memberName As String, ByVal memberValue As Object)
End Interface
''' <summary>
''' IVarLookupMDI inherits this interface, so an MDI object itself also exposes GetMDI.
''' </summary>
Public Interface IVarLookupParent
    Inherits IVarLookupWindow
    Function GetMDI() As IVarLookupMDI
End Interface
Public Interface IVarLookupMDI
    Inherits IVarLookupParent
    ''' <summary>
    ''' Returns the child as IVarLookupTopLevel, which lets a caller go from an MDI container to a
    ''' named child and then use GetFromAnyForm or LateGet on it.
    ''' </summary>
    Function GetMDIChild(ByVal childName As String) As IVarLookupTopLevel
End Interface
''' <summary>
''' Declares no members of its own and only marks control windows as a type separate from parents in
''' the hierarchy.
''' </summary>
Public Interface IVarLookupControl
    Inherits IVarLookupWindow
End Interface
''' <summary>
''' Gives untyped value access; each typed field interface below inherits it and adds a GetValue and
''' SetValue pair for one value type.
''' </summary>
Public Interface IVarLookupFieldValue
    Inherits IVarLookupControl
    Function GetObjectValue() As Object
    Sub SetObjectValue(ByVal value As Object)
End Interface
Public Interface IVarLookupColumn
    Inherits IVarLookupWindow
    ''' <summary>
    ''' Derives from IVarLookupWindow directly, not from IVarLookupControl, and returns its grid as
    ''' an IVarLookupParent.
    ''' </summary>
    Function GetParentGrid() As IVarLookupParent
End Interface
''' <summary>
''' The typed field interfaces each declare a GetValue that differs only in return type. A class
''' implementing two of them must therefore map the two GetValue members to different method names
''' through Implements clauses.
''' </summary>
Public Interface IVarLookupFieldString
    Inherits IVarLookupFieldValue
    Function GetValue() As String
    Sub SetValue(ByVal value As String)
End Interface
Public Interface IVarLookupFieldBinary
    Inherits IVarLookupFieldValue
    Function GetValue() As Byte()
    Sub SetValue(ByVal value As Byte())
End Interface
Public Interface IVarLookupFieldBoolean
    Inherits IVarLookupFieldValue
    Function GetValue() As Boolean
    Sub SetValue(ByVal value As Boolean)
End Interface
Public Interface IVarLookupFieldDecimal
    Inherits IVarLookupFieldValue
    Function GetValue() As SalDecimal
    Sub SetValue(ByVal value As SalDecimal)
End Interface
Public Interface IVarLookupFieldLong
    Inherits IVarLookupFieldValue
    Function GetValue() As SalLong
    Sub SetValue(ByVal value As SalLong)
End Interface
Public Interface IVarLookupFieldDate
    Inherits IVarLookupFieldValue
    Function GetValue() As SalDate
    Sub SetValue(ByVal value As SalDate)
End Interface
Public Interface IVariableLookup
    ''' <summary>
    ''' The errorOnNotFound flag is the only difference within each pair of overloads; what the
    ''' shorter overloads do about a missing name is up to the implementing class.
    ''' </summary>
    Function LateGet(ByVal varName As String) As Object
    Function LateGet(ByVal varName As String, ByVal errorOnNotFound As Boolean) As Object
    Sub LateSet(ByVal varName As String, ByVal newValue As Object)
    Sub LateSet(ByVal varName As String, ByVal newValue As Object, ByVal errorOnNotFound As Boolean)
End Interface
''' <summary>
''' GetParent returns IVarLookupParent, which itself inherits IVarLookupWindow, so a caller can walk
''' upward by calling GetParent on each result.
''' </summary>
Public Interface IVarLookupWindow
    Inherits IVariableLookup
    Function GetParent() As IVarLookupParent
End Interface
''' <summary>
''' Declares no members of its own; it gives classes the LateGet and LateSet members without the
''' window-only GetParent.
''' </summary>
Public Interface IVarLookupFunClass
    Inherits IVariableLookup
End Interface
''' <summary>
''' Explicit values start at 1, so 0, the default of an unset EvalContextType field, matches no
''' named member.
''' </summary>
Public Enum EvalContextType
    ChildWindowObj = 1
    ParentWindowObj = 2
    MDI = 3
    FunctionCtxParent = 4
End Enum

'*********************************************************
Public Enum ExpType
    ''' <summary>
    ''' Only the first member has an explicit value; the rest count up, giving ExpTypeLiteral 2,
    ''' ExpTypeFunctionCall 3 and ExpTypeReference 4.
    ''' </summary>
    ExpTypeOp = 1
    ExpTypeLiteral
    ExpTypeFunctionCall
    ExpTypeReference
End Enum

'********************************************
Public Enum TokenType
    ''' <summary>
    ''' Numbered 1 through 4 in declaration order, so inserting a member before the last one would
    ''' shift the values after it.
    ''' </summary>
    TokenOperator = 1
    TokenLiteral
    TokenIdentifier
    TokenComment
End Enum

'***************************************
Public Enum TokenDataType
    ''' <summary>
    ''' No explicit values, so TokenDataNone is 0 and is the default of any unset field, and
    ''' TokenDataFloat is 6.
    ''' </summary>
    TokenDataNone
    TokenDataString
    TokenDataInteger
    TokenDataDecimal
    TokenDataHex
    TokenDataDate
    TokenDataFloat
End Enum

' SAL data type codes

Friend Enum SALDataType
    ''' <summary>
    ''' Codes run 1 through 8, one per kind, and none of them is 0.
    ''' </summary>
    SALTypeNumber = 1
    SALTypeString = 2
    SALTypeLongString = 3
    SALTypeDateTime = 4
    SALTypeSQLHandle = 5
    SALTypeFileHandle = 6
    SALTypeBoolean = 7
    SALTypeWindowHandle = 8
End Enum

' VB data type codes

Public Enum VBDataType
    ''' <summary>
    ''' Values are not contiguous and mix hex and decimal literals, so members cannot be treated as
    ''' one range. VBTypeForm (&amp;H100, 256) through VBTypeSplitterBar (&amp;H12D, 301) form a
    ''' block made up mostly of window and control kinds.
    ''' </summary>
    VBTypeLong = 3
    VBTypeDate = 7
    VBTypeString = 8
    VBTypeBoolean = 11
    VBTypeDecimal = 14
    ''' <summary>
    ''' Every other member is below &amp;H2000, and this value is a single bit, so it can be
    ''' combined with another code by Or without overlap; for example, VBTypeString Or VBTypeArray =
    ''' 8 Or 8192 = 8200.
    ''' </summary>
    VBTypeArray = &H2000         ' 0x2000
    VBTypeMessageParam = 70
    VBTypeTemplate = 512
    VBTypeQuery = 64
    VBTypeBinaryString = 65
    VBTypeAnyString = 66
    VBTypeReportBindString = 67
    VBTypeLongString = 68
    VBTypeAnyLongString = 69
    VBTypeLongNative = 80
    VBTypeDecimalNative = 81
    VBTypeAnyNumNative = 82
    VBTypeDateNative = 83
    VBTypeFileHandle = 84
    VBTypeTreeNode = 85
    ''' <summary>
    ''' &amp;H80 is 128, and VBTypeNothing follows it at 129.
    ''' </summary>
    VBTypeAnyNum = &H80         '0x80
    VBTypeNothing = 129         '0x81
    VBTypeObject = 9
    VBTypeDataObject = 2
    VBTypeForm = &H100          '256
    VBTypeControl = 257
    VBTypeTextBox = 258
    VBTypeList = 259
    VBTypeColumn = 261
    VBTypeMDI = 262
    VBTypePicture = 263
    VBTypeButton = 264
    VBTypeTopLevel = 265        '0x109
    VBTypeParentWindow = 266    '0x10A
    VBTypeAnyWindow = 267       '0x10b
    VBTypeAnyField = 268        '0x10c
    VBTypeAnyList = 269
    VBTypeCheckBox = 271
    VBTypeOption = 272
    VBTypeChildGrid = 273
    VBTypeParentGrid = 274
    VBTypeAnyGrid = 275
    VBTypeLabel = 276
    VBTypeFrame = 277
    VBTypeLine = 278
    VBTypeClassDefault = 279
    VBTypeWindowHandle = 280
    VBTypeAnyPicture = 281
    VBTypeScrollBar = 282
    VBTypeTabs = 283
    VBTypeComboBox = 284
    VBTypeUndefinedReturn = 285 '0x11d
    VBTypeResource = 286 ''0x11e
    VBTypeProgressBar = 287 ''0x11f
    VBTypeListView = 288 ''0x120
    VBTypeTreeView = 289 ''0x121
    VBTypeVisList = 290 ''0x122 
    VBTypeActiveX = 291 ''0x123
    VBTypeVariant = 292 ''0x124
    VBTypeInterface = 293 ''0x125
    VBTypeAnyCheck = 294 ''0x126
    VBTypeContextMenu = 295 ''0x127
    VBTypeUnknownControl = 296 ''0x128
    VBTypeNumericUpDown = 297  '0x129
    VBTypeMonthCalendar = 298  '0x12a
    VBTypeDateTimePicker = 299  '0x12b
    VBTypeSplitterWindow = 300  '0x12c
    VBTypeSplitterBar = 301  '0x12d
End Enum

'********************************************************
Public Enum VBExpressionType
    ''' <summary>
    ''' Numbered 1 through 10 in declaration order, ending with VBExpTypeProperty at 10.
    ''' </summary>
    VBExpTypeVariable = 1
    VBExpTypeConstant
    VBExpTypeWindowTemplate
    VBExpTypeFunction
    VBExpTypeOp
    VBExpTypeClass
    VBExpTypeModule
    VBExpTypeEnum
    VBExpTypeEnumMember
    VBExpTypeProperty
End Enum

'******************************************************
Public Enum SalDataDictType
    ''' <summary>
    ''' Runtime is 0, which makes it the default for an unset field; Generated is 1.
    ''' </summary>
    Runtime
    Generated
End Enum

''' <summary>
''' EvalAtConversion is 0 and therefore the default; EvalDynamicAtRuntime is 2.
''' </summary>
Public Enum EvalBindingMode
    EvalAtConversion
    EvalAtRuntime
    EvalDynamicAtRuntime
End Enum


''' <summary>
''' Each Lookup function returns whether the name was resolved and hands its results back through
''' the ByRef memInfo, dataType and isStatic arguments.
''' </summary>
Public Interface ISalDataDictionary
    Sub InitializeRenames()
    Sub InitializeCaches()

    ''' <summary>
    ''' One overload records a rename by name alone; the other scopes it to a containing Type.
    ''' </summary>
    Sub AddRename(ByVal originalName As String, ByVal newName As String)
    Sub AddRename(ByVal containingType As Type, ByVal originalName As String, ByVal newName As String)

    Function LookupVariable(ByVal lookupContext As Type, ByVal variableName As String, ByRef memInfo As System.Reflection.MemberInfo, ByRef dataType As Type, ByRef isStatic As Boolean) As Boolean
    Function LookupVariable(ByVal variableName As String, ByRef memInfo As System.Reflection.MemberInfo, ByRef dataType As Type, ByRef isStatic As Boolean) As Boolean

    ''' <summary>
    ''' This overload adds a base class Type and a List(Of EvalOp). Because the list is passed as a
    ''' reference, the implementer can add entries that the caller then sees.
    ''' </summary>
    Function LookupVariable(ByVal lookupContext As Type, ByVal variableName As String, ByRef memInfo As System.Reflection.MemberInfo, ByRef dataType As Type, ByRef isStatic As Boolean, ByVal baseClassName As Type, ByVal delegateEvalOps As List(Of EvalOp)) As Boolean

    Function LookupFunction(ByVal lookupContext As Type, ByVal functionName As String, ByRef memInfo As System.Reflection.MemberInfo, ByRef dataType As Type, ByRef isStatic As Boolean) As Boolean
    Function LookupFunction(ByVal lookupContext As Type, ByVal functionName As String, ByRef memInfo As System.Reflection.MemberInfo, ByRef dataType As Type, ByRef isStatic As Boolean, ByVal baseClassName As Type) As Boolean
    Function LookupFunction(ByVal functionName As String, ByRef memInfo As System.Reflection.MemberInfo, ByRef dataType As Type, ByRef isStatic As Boolean) As Boolean

    Function LookupClassName(ByVal nextRefVar As String, ByRef classType As Type) As Boolean

    Sub AddGlobal(ByVal variableName As String, ByVal memInfo As System.Reflection.MemberInfo)

End Interface


''' <summary>
''' Numbered 1 through 18; OpUnaryPlus sits last at 18, apart from OpUnaryMinus at 5.
''' </summary>
Public Enum OperatorType
    OpMultiply = 1
    OpDivide
    OpAdd
    OpSub
    OpUnaryMinus
    OpBitAnd
    OpBitOr
    OpAnd
    OpOr
    OpNot
    OpConcat
    OpEquals
    OpNotEquals
    OpLessThan
    OpGreaterThan
    OpLTEquals
    OpGTEquals
    OpUnaryPlus
End Enum

'*********************************************
Friend Enum StatementType
    ''' <summary>
    ''' Numbered 1 through 16, with StateError last.
    ''' </summary>
    StateCall = 1
    StateSet
    StateWhile
    StateLoop
    StateIf
    StateElse
    StateElseIf
    StateBreak
    StateWhen
    StateReturn
    StateSelect
    StateCase
    StateDefault
    StateOn
    StateComment
    StateError
End Enum

'*********************************************
Public Enum DotType
    ''' <summary>
    ''' Numbered from NoDot at 1 through FunCall at 4.
    ''' </summary>
    NoDot = 1
    Dot
    DoubleDot
    FunCall 'a function call's result is subject to matching on member next
End Enum


''' <summary>
''' Each delegate here takes the same pair, a context to resolve names in and the window being read,
''' and they differ only in result type.
''' </summary>
Friend Delegate Function GetObjectValDelegate(ByVal hWndContext As IVariableLookup, ByVal hWndItem As IVarLookupWindow) As Object
''' <summary>
''' The only Public delegate here, and the only Sub. Because arrays are passed as references, the
''' callee can write results into the elements of objDataArray.
''' </summary>
Public Delegate Sub GetDataArrayDelegate(ByVal hWndContext As IVariableLookup, ByVal hWndItem As IVarLookupWindow, ByVal objDataArray() As Object)
Friend Delegate Function GetNumValDelegate(ByVal hWndContext As IVariableLookup, ByVal hWndItem As IVarLookupWindow) As SalDecimal
Friend Delegate Function GetStrValDelegate(ByVal hWndContext As IVariableLookup, ByVal hWndItem As IVarLookupWindow) As String
Friend Delegate Function GetDateValDelegate(ByVal hWndContext As IVariableLookup, ByVal hWndItem As IVarLookupWindow) As SalDate

''' <summary>
''' Returns a window rather than a plain value, for reading an item whose value is a handle.
''' </summary>
Friend Delegate Function GetHandleValDelegate(ByVal hWndContext As IVariableLookup, ByVal hWndItem As IVarLookupWindow) As IVarLookupWindow
