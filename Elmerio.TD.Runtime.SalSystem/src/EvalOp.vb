Imports System.Globalization
Imports System.Reflection
Imports System.Reflection.Emit

''' <summary>
''' One step of a runtime expression evaluation. SalEvaluator collects the steps of an
''' expression in order and then has each write its IL into the shared ILGen of the dynamic
''' method being built. The dynamic methods take the code context (IVariableLookup) as argument
''' 0 and the window item (IVarLookupWindow) as argument 1; a Set keeps the value to store in a
''' local whose index the set steps are given.
''' </summary>
Public Class EvalOp

    ''' <summary>
    ''' The generator of the method being built; one process-wide slot.
    ''' </summary>
    Public Shared ILGen As ILGenerator

    Public Shared Sub GenerateAllIL(ByVal evaluationSteps As List(Of EvalOp))
        For Each currStep As EvalOp In evaluationSteps
            currStep.GenerateIL()
        Next
    End Sub

    Public Overridable Sub GenerateIL()
    End Sub

    ''' <summary>
    ''' Emits the conversion of the value on the stack from one type to another. Nothing as the
    ''' target leaves the value as it is; reference types that already fit are left alone.
    ''' </summary>
    Protected Shared Sub EmitConvert(ByVal fromType As Type, ByVal toType As Type)
        If fromType Is Nothing Then fromType = GetType(Object)
        If toType Is Nothing OrElse toType Is fromType Then Return
        If Not toType.IsValueType AndAlso Not fromType.IsValueType AndAlso toType.IsAssignableFrom(fromType) Then Return
        If fromType.IsValueType Then ILGen.Emit(OpCodes.Box, fromType)
        If toType Is GetType(Object) Then Return
        ILGen.Emit(OpCodes.Ldtoken, toType)
        ILGen.Emit(OpCodes.Call, GetType(Type).GetMethod("GetTypeFromHandle"))
        ILGen.Emit(OpCodes.Call, GetType(EvalOp).GetMethod("ConvertValue"))
        EmitFromObject(toType)
    End Sub

    ''' <summary>
    ''' Turns the Object on the stack into a value of the given type: unboxed for a value type,
    ''' cast for a reference type.
    ''' </summary>
    Protected Shared Sub EmitFromObject(ByVal toType As Type)
        If toType.IsValueType Then
            ILGen.Emit(OpCodes.Unbox_Any, toType)
        ElseIf toType IsNot GetType(Object) Then
            ILGen.Emit(OpCodes.Castclass, toType)
        End If
    End Sub

    ''' <summary>
    ''' Boxes the value on the stack when its type is a value type.
    ''' </summary>
    Protected Shared Sub EmitBox(ByVal fromType As Type)
        If fromType IsNot Nothing AndAlso fromType.IsValueType Then ILGen.Emit(OpCodes.Box, fromType)
    End Sub

    ''' <summary>
    ''' Loads a field or property of the object on the stack, or a static one.
    ''' </summary>
    Protected Shared Sub EmitLoadMember(ByVal memInfo As MemberInfo)
        Dim field As FieldInfo = TryCast(memInfo, FieldInfo)
        If field IsNot Nothing Then
            ILGen.Emit(If(field.IsStatic, OpCodes.Ldsfld, OpCodes.Ldfld), field)
        Else
            EmitCall(CType(memInfo, PropertyInfo).GetGetMethod(True))
        End If
    End Sub

    Protected Shared Sub EmitCall(ByVal method As MethodInfo)
        ILGen.Emit(If(method.IsStatic, OpCodes.Call, OpCodes.Callvirt), method)
    End Sub

    Protected Shared Function MemberType(ByVal memInfo As MemberInfo) As Type
        If TypeOf memInfo Is FieldInfo Then Return CType(memInfo, FieldInfo).FieldType
        Return CType(memInfo, PropertyInfo).PropertyType
    End Function

    ''' <summary>
    ''' Builds an Object() from the Integer indexes on the stack, for the late-bound array steps.
    ''' </summary>
    Protected Shared Sub EmitIndexArray(ByVal noOfIndexes As Integer)
        ILGen.Emit(OpCodes.Call, GetType(SalEvaluator).GetMethod("MakeIndexArray" & noOfIndexes))
    End Sub

    Protected Shared Sub EmitHelper(ByVal name As String)
        ILGen.Emit(OpCodes.Call, GetType(EvalOp).GetMethod(name))
    End Sub

    ''' <summary>
    ''' Converts a value to the given type the way SAL does: numbers through SalNumber, dates
    ''' through SalDate, NULL to the type's NULL.
    ''' </summary>
    Public Shared Function ConvertValue(ByVal value As Object, ByVal toType As Type) As Object
        If toType Is GetType(SalDecimal) Then Return SalNumber.ToSalDecimal(value)
        If toType Is GetType(SalLong) Then Return SalNumber.ToSalLong(value)
        If toType Is GetType(Decimal) Then Return SalNumber.ToDecimal(value)
        If toType Is GetType(Long) Then Return SalNumber.ToLong(value)
        If toType Is GetType(Integer) Then Return SalNumber.ToInt(value)
        If toType Is GetType(Boolean) Then Return SalNumber.ToBool(value)
        If toType Is GetType(SalDate) Then Return New SalDate(value)
        If toType Is GetType(String) Then Return If(value Is Nothing, String.Empty, value.ToString())
        If value Is Nothing OrElse toType.IsInstanceOfType(value) Then Return value
        Return Convert.ChangeType(value, toType, CultureInfo.InvariantCulture)
    End Function

    Public Shared Function ParseDecimal(ByVal text As String) As Decimal
        Return Decimal.Parse(text, NumberStyles.Float, CultureInfo.InvariantCulture)
    End Function

    Public Shared Function NumberNull() As SalDecimal
        Return SalDecimal.Null
    End Function

    Public Shared Function Add(ByVal a As SalDecimal, ByVal b As SalDecimal) As SalDecimal
        Return a + b
    End Function

    Public Shared Function Subtract(ByVal a As SalDecimal, ByVal b As SalDecimal) As SalDecimal
        Return a - b
    End Function

    Public Shared Function Multiply(ByVal a As SalDecimal, ByVal b As SalDecimal) As SalDecimal
        Return a * b
    End Function

    Public Shared Function Divide(ByVal a As SalDecimal, ByVal b As SalDecimal) As SalDecimal
        Return a / b
    End Function

    ''' <summary>
    ''' The object a context step loads: the context itself, the window it sits in, its MDI
    ''' window or the host of a function context.
    ''' </summary>
    Public Shared Function GetContext(ByVal ctx As IVariableLookup, ByVal contextType As Integer) As Object
        Select Case CType(contextType, EvalContextType)
            Case EvalContextType.ParentWindowObj
                If TypeOf ctx Is SalFunctionContext Then Return CType(ctx, SalFunctionContext).GetHost()
                If TypeOf ctx Is IVarLookupParent OrElse Not TypeOf ctx Is IVarLookupWindow Then Return ctx
                Return SalEvaluator.GethWndForm(ctx)
            Case EvalContextType.MDI
                Return SalEvaluator.GethWndMDI(ctx)
            Case EvalContextType.FunctionCtxParent
                Return SalEvaluator.GetFunctionScopeParent(ctx)
            Case Else
                Return ctx
        End Select
    End Function

    Public Shared Function GetParentOf(ByVal window As IVarLookupWindow) As Object
        Return window.GetParent()
    End Function
End Class

''' <summary>
''' A step that leaves a value of a natural type and converts it to the type wanted by its
''' consumer, when one was given.
''' </summary>
Public Class EvalOpTyped
    Inherits EvalOp

    Protected m_SetDataType As Type

    Public Sub New(ByVal setDataType As Type)
        m_SetDataType = setDataType
    End Sub

    Protected Sub EmitToSetType(ByVal naturalType As Type)
        EmitConvert(naturalType, m_SetDataType)
    End Sub
End Class

Public Class EvalOpDataConvert
    Inherits EvalOp
    Private m_FromType As Type
    Private m_ToType As Type

    Public Sub New(ByVal fromType As Type, ByVal toType As Type)
        m_FromType = fromType
        m_ToType = toType
    End Sub

    Public Overrides Sub GenerateIL()
        EmitConvert(m_FromType, m_ToType)
    End Sub
End Class

Public Class EvalOpToInt
    Inherits EvalOpDataConvert

    Public Sub New(ByVal fromType As Type)
        MyBase.New(fromType, GetType(Integer))
    End Sub
End Class

Public Class EvalOpLoadLiteralInt
    Inherits EvalOpTyped
    Private m_Value As Long

    Public Sub New(ByVal value As Long, ByVal setDataType As Type)
        MyBase.New(setDataType)
        m_Value = value
    End Sub

    Public Overrides Sub GenerateIL()
        ILGen.Emit(OpCodes.Ldc_I8, m_Value)
        EmitToSetType(GetType(Long))
    End Sub
End Class

Public Class EvalOpLoadLiteralDec
    Inherits EvalOpTyped
    Private m_Text As String

    Public Sub New(ByVal text As String, ByVal setDataType As Type)
        MyBase.New(setDataType)
        m_Text = text
    End Sub

    Public Overrides Sub GenerateIL()
        ILGen.Emit(OpCodes.Ldstr, m_Text)
        EmitHelper("ParseDecimal")
        EmitToSetType(GetType(Decimal))
    End Sub
End Class

Public Class EvalOpLoadLiteralString
    Inherits EvalOpTyped
    Private m_Text As String

    Public Sub New(ByVal text As String, ByVal setDataType As Type)
        MyBase.New(setDataType)
        m_Text = text
    End Sub

    Public Overrides Sub GenerateIL()
        ILGen.Emit(OpCodes.Ldstr, m_Text)
        EmitToSetType(GetType(String))
    End Sub
End Class

Public Class EvalOpLoadLiteralDate
    Inherits EvalOpTyped
    Private m_Text As String

    Public Sub New(ByVal setDataType As Type, ByVal text As String)
        MyBase.New(setDataType)
        m_Text = text
    End Sub

    Public Overrides Sub GenerateIL()
        ILGen.Emit(OpCodes.Ldstr, m_Text)
        ILGen.Emit(OpCodes.Call, GetType(SalDate).GetMethod("StringToDate"))
        EmitToSetType(GetType(SalDate))
    End Sub
End Class

Public Class EvalOpLoadNull
    Inherits EvalOp

    Public Overrides Sub GenerateIL()
        ILGen.Emit(OpCodes.Ldnull)
    End Sub
End Class

Public Class EvalOpLoadNumberNull
    Inherits EvalOpTyped

    Public Sub New(ByVal setDataType As Type)
        MyBase.New(setDataType)
    End Sub

    Public Overrides Sub GenerateIL()
        EmitHelper("NumberNull")
        EmitToSetType(GetType(SalDecimal))
    End Sub
End Class

Public Class EvalOpPop
    Inherits EvalOp

    Public Overrides Sub GenerateIL()
        ILGen.Emit(OpCodes.Pop)
    End Sub
End Class

Public Class EvalOpCastRef
    Inherits EvalOp
    Private m_Type As Type

    Public Sub New(ByVal castType As Type)
        m_Type = castType
    End Sub

    Public Overrides Sub GenerateIL()
        EmitFromObject(m_Type)
    End Sub
End Class

''' <summary>
''' Adds the two SalDecimal operands on the stack.
''' </summary>
Public Class EvalOpAddition
    Inherits EvalOpTyped

    Public Sub New(ByVal setDataType As Type)
        MyBase.New(setDataType)
    End Sub

    Public Overrides Sub GenerateIL()
        EmitHelper("Add")
        EmitToSetType(GetType(SalDecimal))
    End Sub
End Class

Public Class EvalOpSubtraction
    Inherits EvalOpTyped

    Public Sub New(ByVal setDataType As Type)
        MyBase.New(setDataType)
    End Sub

    Public Overrides Sub GenerateIL()
        EmitHelper("Subtract")
        EmitToSetType(GetType(SalDecimal))
    End Sub
End Class

Public Class EvalOpMultiplication
    Inherits EvalOpTyped

    Public Sub New(ByVal setDataType As Type)
        MyBase.New(setDataType)
    End Sub

    Public Overrides Sub GenerateIL()
        EmitHelper("Multiply")
        EmitToSetType(GetType(SalDecimal))
    End Sub
End Class

Public Class EvalOpDivision
    Inherits EvalOpTyped

    Public Sub New(ByVal setDataType As Type)
        MyBase.New(setDataType)
    End Sub

    Public Overrides Sub GenerateIL()
        EmitHelper("Divide")
        EmitToSetType(GetType(SalDecimal))
    End Sub
End Class

''' <summary>
''' Loads a context object, from the code context or, for hWnd* references, from the window
''' item, cast to the type the following steps expect.
''' </summary>
Public Class EvalOpLoadContext
    Inherits EvalOp
    Private m_Type As Type
    Private m_ContextType As EvalContextType
    Private m_FromWindowItem As Boolean

    Public Sub New(ByVal contextClass As Type, ByVal contextType As EvalContextType)
        Me.New(contextClass, contextType, False)
    End Sub

    Public Sub New(ByVal contextClass As Type, ByVal contextType As EvalContextType, ByVal fromWindowItem As Boolean)
        m_Type = contextClass
        m_ContextType = contextType
        m_FromWindowItem = fromWindowItem
    End Sub

    Public Overrides Sub GenerateIL()
        ILGen.Emit(If(m_FromWindowItem, OpCodes.Ldarg_1, OpCodes.Ldarg_0))
        ILGen.Emit(OpCodes.Ldc_I4, CInt(m_ContextType))
        EmitHelper("GetContext")
        EmitFromObject(m_Type)
    End Sub
End Class

''' <summary>
''' Replaces the window on the stack by its parent.
''' </summary>
Public Class EvalOpGetParent
    Inherits EvalOp
    Private m_Type As Type

    Public Sub New(ByVal parentType As Type)
        m_Type = parentType
    End Sub

    Public Overrides Sub GenerateIL()
        ILGen.Emit(OpCodes.Castclass, GetType(IVarLookupWindow))
        EmitHelper("GetParentOf")
        If Not m_Type.IsValueType Then EmitFromObject(m_Type)
    End Sub
End Class

''' <summary>
''' Loads a top-level window through its class's static myref getter.
''' </summary>
Public Class EvalOpGetForm
    Inherits EvalOp
    Private m_Getter As MethodInfo
    Private m_Name As String

    Public Sub New(ByVal getter As MethodInfo, ByVal name As String)
        m_Getter = getter
        m_Name = name
    End Sub

    Public Overrides Sub GenerateIL()
        EmitCall(m_Getter)
    End Sub
End Class

''' <summary>
''' Replaces the MDI window on the stack by its child window of the given name.
''' </summary>
Public Class EvalOpGetMDIChild
    Inherits EvalOp
    Private m_Type As Type
    Private m_Name As String

    Public Sub New(ByVal childType As Type, ByVal name As String)
        m_Type = childType
        m_Name = name
    End Sub

    Public Overrides Sub GenerateIL()
        ILGen.Emit(OpCodes.Castclass, GetType(IVarLookupMDI))
        ILGen.Emit(OpCodes.Ldstr, m_Name)
        EmitCall(GetType(IVarLookupMDI).GetMethod("GetMDIChild"))
        EmitFromObject(m_Type)
    End Sub
End Class

''' <summary>
''' Loads a field or property; with getValue, the value of the field object (a control with a
''' value) instead of the object.
''' </summary>
Public Class EvalOpLoadField
    Inherits EvalOpTyped
    Protected m_MemInfo As MemberInfo
    Protected m_GetValue As Boolean
    Protected m_ValueDataType As Type

    Public Sub New(ByVal memInfo As MemberInfo, ByVal getValue As Boolean, ByVal setDataType As Type, ByVal valueDataType As Type)
        MyBase.New(setDataType)
        m_MemInfo = memInfo
        m_GetValue = getValue
        m_ValueDataType = valueDataType
    End Sub

    Public Overrides Sub GenerateIL()
        EmitLoadMember(m_MemInfo)
        If m_GetValue Then
            EmitCall(GetType(IVarLookupFieldValue).GetMethod("GetObjectValue"))
            EmitConvert(GetType(Object), m_ValueDataType)
            EmitToSetType(m_ValueDataType)
        Else
            EmitToSetType(MemberType(m_MemInfo))
        End If
    End Sub
End Class

''' <summary>
''' Loads the array object whose element the following steps index.
''' </summary>
Public Class EvalOpLoadArray
    Inherits EvalOpLoadField

    Public Sub New(ByVal memInfo As MemberInfo, ByVal getValue As Boolean, ByVal setDataType As Type, ByVal arrayType As Type, ByVal noOfIndexes As Integer)
        MyBase.New(memInfo, getValue, setDataType, arrayType)
    End Sub
End Class

''' <summary>
''' Reads an element through the array's Item property; the array and the indexes are on the
''' stack.
''' </summary>
Public Class EvalOpLoadArrayEle
    Inherits EvalOpTyped
    Private m_Item As PropertyInfo

    Public Sub New(ByVal itemProperty As PropertyInfo, ByVal setDataType As Type, ByVal valueDataType As Type, ByVal noOfIndexes As Integer)
        MyBase.New(setDataType)
        m_Item = itemProperty
    End Sub

    Public Overrides Sub GenerateIL()
        EmitCall(m_Item.GetGetMethod())
        EmitToSetType(m_Item.PropertyType)
    End Sub
End Class

''' <summary>
''' Stores the value kept in local varPosition into a field or property of the object on the
''' stack (or a static one); with setValue, into the value of the field object.
''' </summary>
Public Class EvalOpSetField
    Inherits EvalOpTyped
    Private m_MemInfo As MemberInfo
    Private m_SetValue As Boolean
    Private m_ValueDataType As Type
    Private m_VarPosition As Short

    Public Sub New(ByVal memInfo As MemberInfo, ByVal setValue As Boolean, ByVal setDataType As Type, ByVal valueDataType As Type, ByVal varPosition As Short)
        MyBase.New(setDataType)
        m_MemInfo = memInfo
        m_SetValue = setValue
        m_ValueDataType = valueDataType
        m_VarPosition = varPosition
    End Sub

    Public Overrides Sub GenerateIL()
        Dim localType As Type = If(m_SetDataType, m_ValueDataType)
        If m_SetValue Then
            EmitLoadMember(m_MemInfo)
            ILGen.Emit(OpCodes.Ldloc, m_VarPosition)
            EmitConvert(localType, GetType(Object))
            EmitCall(GetType(IVarLookupFieldValue).GetMethod("SetObjectValue"))
            Return
        End If
        ILGen.Emit(OpCodes.Ldloc, m_VarPosition)
        EmitConvert(localType, MemberType(m_MemInfo))
        Dim field As FieldInfo = TryCast(m_MemInfo, FieldInfo)
        If field IsNot Nothing Then
            ILGen.Emit(If(field.IsStatic, OpCodes.Stsfld, OpCodes.Stfld), field)
        Else
            EmitCall(CType(m_MemInfo, PropertyInfo).GetSetMethod(True))
        End If
    End Sub
End Class

''' <summary>
''' Stores the value kept in local varPosition through the array's Item property; the array
''' and the indexes are on the stack.
''' </summary>
Public Class EvalOpSetArrayEle
    Inherits EvalOpTyped
    Private m_Item As PropertyInfo
    Private m_ValueDataType As Type
    Private m_VarPosition As Short

    Public Sub New(ByVal itemProperty As PropertyInfo, ByVal setValue As Boolean, ByVal setDataType As Type, ByVal valueDataType As Type, ByVal varPosition As Short, ByVal noOfIndexes As Integer)
        MyBase.New(setDataType)
        m_Item = itemProperty
        m_ValueDataType = valueDataType
        m_VarPosition = varPosition
    End Sub

    Public Overrides Sub GenerateIL()
        ILGen.Emit(OpCodes.Ldloc, m_VarPosition)
        EmitConvert(If(m_SetDataType, m_ValueDataType), m_Item.PropertyType)
        EmitCall(m_Item.GetSetMethod())
    End Sub
End Class

''' <summary>
''' Reads a member by name from the object on the stack, through SalReflection.
''' </summary>
Public Class EvalOpLoadLate
    Inherits EvalOpTyped
    Protected m_Name As String

    Public Sub New(ByVal name As String, ByVal setDataType As Type)
        MyBase.New(setDataType)
        m_Name = name
    End Sub

    Public Overrides Sub GenerateIL()
        ILGen.Emit(OpCodes.Castclass, GetType(IVariableLookup))
        ILGen.Emit(OpCodes.Ldstr, m_Name)
        ILGen.Emit(OpCodes.Ldnull)
        ILGen.Emit(OpCodes.Ldc_I4_1)
        ILGen.Emit(OpCodes.Call, GetType(SalReflection).GetMethod("LateGetEvaluator"))
        EmitToSetType(GetType(Object))
    End Sub
End Class

''' <summary>
''' Reads an array element by the array's name; the object and the indexes are on the stack.
''' </summary>
Public Class EvalOpLoadLateArrayEle
    Inherits EvalOpTyped
    Private m_Name As String
    Private m_NoOfIndexes As Integer

    Public Sub New(ByVal name As String, ByVal setDataType As Type, ByVal noOfIndexes As Integer)
        MyBase.New(setDataType)
        m_Name = name
        m_NoOfIndexes = noOfIndexes
    End Sub

    Public Overrides Sub GenerateIL()
        EmitIndexArray(m_NoOfIndexes)
        ILGen.Emit(OpCodes.Ldstr, m_Name)
        ILGen.Emit(OpCodes.Ldc_I4_1)
        ILGen.Emit(OpCodes.Call, GetType(SalReflection).GetMethod("LateGetEvaluatorArrayEle"))
        EmitToSetType(GetType(Object))
    End Sub
End Class

''' <summary>
''' Writes the value kept in local varPosition to a member, by name, of the object on the stack.
''' SetDataType is the type of that local.
''' </summary>
Public Class EvalOpSetLate
    Inherits EvalOp
    Private m_Name As String
    Private m_VarPosition As Short

    Public Property SetDataType As Type

    Public Sub New(ByVal name As String, ByVal valueType As Type, ByVal varPosition As Short)
        m_Name = name
        SetDataType = valueType
        m_VarPosition = varPosition
    End Sub

    Public Overrides Sub GenerateIL()
        ILGen.Emit(OpCodes.Castclass, GetType(IVariableLookup))
        ILGen.Emit(OpCodes.Ldstr, m_Name)
        ILGen.Emit(OpCodes.Ldloc, m_VarPosition)
        EmitBox(SetDataType)
        ILGen.Emit(OpCodes.Ldnull)
        ILGen.Emit(OpCodes.Ldc_I4_1)
        ILGen.Emit(OpCodes.Call, GetType(SalReflection).GetMethod("LateSetEvaluator"))
        ILGen.Emit(OpCodes.Pop)
    End Sub
End Class

''' <summary>
''' Writes the value kept in local varPosition to an array element by the array's name; the
''' object and the indexes are on the stack.
''' </summary>
Public Class EvalOpSetLateArrayEle
    Inherits EvalOp
    Private m_Name As String
    Private m_VarPosition As Short
    Private m_NoOfIndexes As Integer

    Public Property SetDataType As Type

    Public Sub New(ByVal name As String, ByVal valueType As Type, ByVal varPosition As Short, ByVal noOfIndexes As Integer)
        m_Name = name
        SetDataType = valueType
        m_VarPosition = varPosition
        m_NoOfIndexes = noOfIndexes
    End Sub

    Public Overrides Sub GenerateIL()
        EmitIndexArray(m_NoOfIndexes)
        ILGen.Emit(OpCodes.Ldstr, m_Name)
        ILGen.Emit(OpCodes.Ldloc, m_VarPosition)
        EmitBox(SetDataType)
        ILGen.Emit(OpCodes.Ldc_I4_1)
        ILGen.Emit(OpCodes.Call, GetType(SalReflection).GetMethod("LateSetEvaluatorArrayEle"))
        ILGen.Emit(OpCodes.Pop)
    End Sub
End Class

''' <summary>
''' Reads a variable of any form of the application, through the top-level window on the stack.
''' </summary>
Public Class EvalOpLoadLateAnyForm
    Inherits EvalOpTyped
    Private m_Name As String

    Public Sub New(ByVal name As String, ByVal setDataType As Type)
        MyBase.New(setDataType)
        m_Name = name
    End Sub

    Public Overrides Sub GenerateIL()
        ILGen.Emit(OpCodes.Castclass, GetType(IVarLookupTopLevel))
        ILGen.Emit(OpCodes.Ldstr, m_Name)
        EmitCall(GetType(IVarLookupTopLevel).GetMethod("GetFromAnyForm"))
        EmitToSetType(GetType(Object))
    End Sub
End Class

''' <summary>
''' Writes the value kept in local varPosition to a variable of any form of the application,
''' through the top-level window on the stack.
''' </summary>
Public Class EvalOpSetLateAnyForm
    Inherits EvalOpTyped
    Private m_Name As String
    Private m_VarPosition As Short

    Public Sub New(ByVal name As String, ByVal varPosition As Short, ByVal setDataType As Type)
        MyBase.New(setDataType)
        m_Name = name
        m_VarPosition = varPosition
    End Sub

    Public Overrides Sub GenerateIL()
        ILGen.Emit(OpCodes.Castclass, GetType(IVarLookupTopLevel))
        ILGen.Emit(OpCodes.Ldstr, m_Name)
        ILGen.Emit(OpCodes.Ldloc, m_VarPosition)
        EmitBox(m_SetDataType)
        EmitCall(GetType(IVarLookupTopLevel).GetMethod("SetOnAnyForm"))
    End Sub
End Class

''' <summary>
''' Reads MyValue, the value of the field context on the stack.
''' </summary>
Public Class EvalOpLoadMyValue
    Inherits EvalOpTyped
    Private m_DataType As Type

    Public Sub New(ByVal setDataType As Type, ByVal dataType As Type)
        MyBase.New(setDataType)
        m_DataType = dataType
    End Sub

    Public Overrides Sub GenerateIL()
        ILGen.Emit(OpCodes.Castclass, GetType(IVarLookupFieldValue))
        EmitCall(GetType(IVarLookupFieldValue).GetMethod("GetObjectValue"))
        EmitConvert(GetType(Object), m_DataType)
        EmitToSetType(m_DataType)
    End Sub
End Class

''' <summary>
''' Sets MyValue, the value of the field context on the stack, from local varPosition.
''' </summary>
Public Class EvalOpSetMyValue
    Inherits EvalOpTyped
    Private m_DataType As Type
    Private m_VarPosition As Short

    Public Sub New(ByVal setDataType As Type, ByVal dataType As Type, ByVal varPosition As Short)
        MyBase.New(setDataType)
        m_DataType = dataType
        m_VarPosition = varPosition
    End Sub

    Public Overrides Sub GenerateIL()
        ILGen.Emit(OpCodes.Castclass, GetType(IVarLookupFieldValue))
        ILGen.Emit(OpCodes.Ldloc, m_VarPosition)
        EmitConvert(If(m_SetDataType, m_DataType), m_DataType)
        EmitBox(m_DataType)
        EmitCall(GetType(IVarLookupFieldValue).GetMethod("SetObjectValue"))
    End Sub
End Class

''' <summary>
''' Calls a method; its instance, when it has one, and its arguments are on the stack.
''' </summary>
Public Class EvalOpInvokeMethod
    Inherits EvalOp
    Private m_Method As MethodInfo

    Public Sub New(ByVal method As MethodInfo)
        m_Method = method
    End Sub

    Public Overrides Sub GenerateIL()
        EmitCall(m_Method)
    End Sub
End Class
