Imports Elmerio.TD.Runtime.NumberDate
Imports Elmerio.TD.Runtime.CoreTypes.Sal
Imports System.Reflection.Emit
Imports System.Reflection
Imports System.Security.Permissions

''' <summary>
''' This class has only shared members. It turns script references and expressions into EvalOp
''' steps, emits those steps as IL into dynamic methods, and runs them. Names are resolved through
''' the shared data dictionary. IL goes to the single EvalOp.ILGen slot, so only one method can be
''' emitted at a time, and every builder sets the slot before it emits.
''' </summary>
Public Class SalEvaluator

  ''' <summary>
  ''' The constructor is private because every member is shared.
  ''' </summary>
  Private Sub New()
    'Do Not instantiate this class. Use shared methods.
    MyBase.New()
  End Sub

  Private Shared _salDataDictionary As ISalDataDictionary

  ''' <summary>
  ''' Parameter type lists for Item indexers of rank 1 to 5, built once and shared.
  ''' </summary>
  Private Shared ReadOnly _argList1() As Type
  Private Shared ReadOnly _argList2() As Type
  Private Shared ReadOnly _argList3() As Type
  Private Shared ReadOnly _argList4() As Type
  Private Shared ReadOnly _argList5() As Type
  Private Shared _salConstants As SalConstantsLookUp
  ''' <summary>
  ''' Counts dump assemblies so that each one gets a unique name.
  ''' </summary>
  Private Shared evalSetDumpCtr As Integer

  ''' <summary>
  ''' Runs before first use. It builds the indexer type lists and the runtime dictionary, so
  ''' DataDict is set unless it is later replaced.
  ''' </summary>
  Shared Sub New()
    _argList1 = New Type() {GetType(Integer)}
    _argList2 = New Type() {GetType(Integer), GetType(Integer)}
    _argList3 = New Type() {GetType(Integer), GetType(Integer), GetType(Integer)}
    _argList4 = New Type() {GetType(Integer), GetType(Integer), GetType(Integer), GetType(Integer)}
    _argList5 = New Type() {GetType(Integer), GetType(Integer), GetType(Integer), GetType(Integer), GetType(Integer)}
    SetupDataDictionary(SalDataDictType.Runtime)
  End Sub

  Public Shared Sub TestSetRef(ByVal salRef As String, ByVal currContext As SalContext, ByRef dataType As String, ByVal setData As Object, ByVal setDataType As Type, ByVal myModule As System.Reflection.Module)
    '--------------------------------------------------------------------------------
    ' Notes: This is a test wrapper for prototyping how a Team Developer Set Statement might look
    '        1. an item reference expression is passed as 1st parameter
    '        2. the context or this reference (the second parameter)
    '        3. the value to set is an object that is bing set into the object referenced by the first parameter
    '--------------------------------------------------------------------------------

    Dim currSelfCtx As IVariableLookup = currContext.CodeContext
    Dim currSelfTopLevelCtx As IVarLookupTopLevel
    Dim currILGen As ILGenerator
    Dim setDestinationDataType As Type = Nothing
    Dim evaluationSteps As List(Of EvalOp)
    Dim tempConvertOp As EvalOpDataConvert
    Dim myNewSetMethod As DynamicMethod

    ' This climbs through control parents until it reaches a top-level context. A context that
    ' is neither top-level nor a control makes the CType throw InvalidCastException. Reaching
    ' Nothing ends the loop and leads to the NOPE result.
    Do While Not currSelfCtx Is Nothing And Not TypeOf (currSelfCtx) Is IVarLookupTopLevel
      currSelfCtx = CType(currSelfCtx, IVarLookupControl).GetParent()
    Loop
    currSelfTopLevelCtx = TryCast(currSelfCtx, IVarLookupTopLevel)

    If Not currSelfTopLevelCtx Is Nothing Then
      myNewSetMethod = New DynamicMethod("myNewSetMethod", Nothing, _
                                         New Type() {GetType(IVariableLookup), _
                                                     GetType(IVarLookupWindow), _
                                                     GetType(Object)}, _
                                                     myModule, True)
      evaluationSteps = New List(Of EvalOp)()
      currILGen = myNewSetMethod.GetILGenerator(256)
      ' EvalOp emits into one shared, process-wide generator slot. It must point at this method
      ' before the conversion below generates any IL.
      EvalOp.ILGen = currILGen

      'Code that may be automatically generated to define a variable of the data type that will be returned after the SET statement (just for testing)
      currILGen.DeclareLocal(setDataType)

      ' Argument 2 is the Object value. It is converted to setDataType and stored in local 0
      ' before the target's steps are emitted. The lookup that follows passes VarPosition 0 to
      ' take the set path.
      currILGen.Emit(OpCodes.Ldarg_2)
      tempConvertOp = New EvalOpDataConvert(GetType(Object), setDataType)
      tempConvertOp.GenerateIL()

      currILGen.Emit(OpCodes.Stloc_0)

      'Code to define a variable of the data type that will be returned after the SET statement
      LookupRef(salRef, currILGen, currContext, True, evaluationSteps, setDestinationDataType, 0, setDataType)
      EvalOp.GenerateAllIL(evaluationSteps)

      'Code to Set the destination object with the given value
      currILGen.Emit(OpCodes.Ret)

      ' This is a static dynamic method, so the target is Nothing and the arguments follow the
      ' signature order.
      myNewSetMethod.Invoke(Nothing, New Object() {currContext.CodeContext, currContext.hWndItem, setData})
      dataType = setDestinationDataType.ToString()
    Else
      ' NOPE marks that no top-level context was found; nothing is set.
      dataType = "NOPE"
    End If
  End Sub

  Public Shared Function TestGetRef(ByVal salRef As String, ByVal currContext As SalContext, ByVal setDataType As Type, ByVal myModule As System.Reflection.Module, ByRef dataType As String, ByRef typeActuallyReturned As String) As String
    '--------------------------------------------------------------------------------
    ' Notes: This is a test wrapper for prototyping how a Team Developer Get Item might look
    '        1. It is passed an item reference name
    '        2. With the context or thisself refrerence (second parameter)
    '        3. and uses the value (third parameter) of the reference to specify a CLR variable of the right type for the get
    '           (before calling EvaluateLookupRef), e.g. int, SalDate, etc.
    '--------------------------------------------------------------------------------

    Dim currSelfCtx As IVariableLookup = currContext.CodeContext
    Dim currSelfTopLevelCtx As IVarLookupTopLevel
    Dim currILGen As ILGenerator
    Dim dataTypeToReturn As Type = Nothing
    Dim evaluationSteps As List(Of EvalOp)
    Dim myMethod As DynamicMethod
    Dim calculatedValue As Object

    Do While Not currSelfCtx Is Nothing And Not TypeOf (currSelfCtx) Is IVarLookupTopLevel
      currSelfCtx = CType(currSelfCtx, IVarLookupControl).GetParent()
    Loop
    currSelfTopLevelCtx = TryCast(currSelfCtx, IVarLookupTopLevel)

    If Not currSelfTopLevelCtx Is Nothing Then
      ' The return type is setDataType, so the evaluated value is converted to it before
      ' returning.
      myMethod = New DynamicMethod("myNewMethod", setDataType, New Type() {GetType(IVariableLookup), GetType(IVarLookupWindow)}, myModule, True)
      evaluationSteps = New List(Of EvalOp)()
      currILGen = myMethod.GetILGenerator(256)

      Evaluate(salRef, currILGen, currContext, True, evaluationSteps, dataTypeToReturn, setDataType)
      EvalOp.GenerateAllIL(evaluationSteps)
      currILGen.Emit(OpCodes.Ret)

      ' For a static dynamic method Invoke ignores the target instance; only the argument array
      ' matters.
      calculatedValue = myMethod.Invoke(currSelfTopLevelCtx, New Object() {currContext.CodeContext, currContext.hWndItem})
      dataType = dataTypeToReturn.ToString()
      typeActuallyReturned = calculatedValue.GetType.ToString()
      Return calculatedValue.ToString()
    Else
      dataType = "NOPE"
      Return String.Empty
    End If
  End Function

  ''' <summary>
  ''' Add a global variable to the Data Dictionary.
  ''' </summary>
  ''' <param name="variableName">Name of the global variable</param>
  ''' <param name="memInfo">Reflection Info object for the global variable.</param>
  ''' <remarks>
  ''' Note: this is method is different than the variable case, it is its classname that is added as the globlal.
  '''      However, we need the member info to create the arguments at runtime as a static member that is a variable
  '''      can be passed as a reference back, by using its class as a qualifier.
  ''' </remarks>
  Public Shared Sub AddGlobal(ByVal variableName As String, ByVal memInfo As System.Reflection.MemberInfo)
    ' Silently ignored when no dictionary exists.
    If SalEvaluator.DataDict Is Nothing Then Exit Sub
    SalEvaluator.DataDict.AddGlobal(variableName, memInfo)
  End Sub

  ''' <summary>
  '''   Builds a Dynamic Method whose body will give values for an array of expression strings.
  ''' </summary>
  ''' <param name="expressionStrings">
  ''' The expression strings whose values will be given by the method contained in the returned delegate.
  ''' </param>
  ''' <param name="myModule">
  '''   The .NET module the dynamic method will be built on.
  ''' </param>
  ''' <returns>
  '''   A type safe delegate that defines a method that returns the values of the expression strings.
  '''   The type is: GetDataArrayDelegate(ByVal currCtx As IVariableLookup, ByVal myWinCtx As IVarLookupWindow, ByVal outvals() As Object)
  ''' </returns>
  <ReflectionPermissionAttribute(SecurityAction.Demand, _
     Flags:=ReflectionPermissionFlag.TypeInformation Or ReflectionPermissionFlag.MemberAccess Or ReflectionPermissionFlag.ReflectionEmit Or ReflectionPermissionFlag.RestrictedMemberAccess)> _
   Public Shared Function BuildGetDataArrayDelegate(ByVal expressionStrings() As String, ByVal hWndContext As SalContext, ByVal myModule As System.Reflection.Module) As GetDataArrayDelegate

    Dim currILGen As ILGenerator
    Dim myCtr As Int32
    Dim evaluationSteps As List(Of EvalOp)
    Dim dataTypeToReturn As Type = Nothing
    Dim currExpressionString As String
    Dim myMethod As DynamicMethod
    Dim arraySize As Integer

    myCtr = 0


    ' A Nothing array throws NullReferenceException. An empty array returns Nothing rather than
    ' a delegate, so callers must test the result for Nothing.
    If expressionStrings Is Nothing Then
      Throw New System.NullReferenceException("First arg of BuildGetDataArrayDelegate cannot be NULL")
    End If
    arraySize = expressionStrings.Length
    If arraySize = 0 Then
      ' no expressions to evaluate.
      Return Nothing
    End If

    ' The signature matches GetDataArrayDelegate: code context, window, output array. The method
    ' returns nothing; every result is written into the array. Passing Object as the set type
    ' below makes each result arrive as Object, which is what Stelem_Ref stores. skipVisibility
    ' is True so the emitted IL may reach non-public members.
    myMethod = New DynamicMethod("GetDataArrayMethod", Nothing, New Type() {GetType(IVariableLookup), GetType(IVarLookupWindow), GetType(Object())}, myModule, True)
    evaluationSteps = New List(Of EvalOp)()
    ' The initial IL buffer is 128 bytes per expression; for example, 3 expressions start at 384
    ' bytes. The generator grows past this size when needed.
    currILGen = myMethod.GetILGenerator(arraySize * 128)

    ' Loop over the array of strings to convert each to one or more op codes.
    For Each currExpressionString In expressionStrings
      ' Generate the code in the IL array to get an reference to the destination array element.
      currILGen.Emit(OpCodes.Ldarg_2) 'load the output array
      ' The output array passed to the delegate must have at least as many elements as
      ' expressionStrings. Element i receives the result of expression i. A shorter array raises
      ' IndexOutOfRangeException when the delegate runs.
      currILGen.Emit(OpCodes.Ldc_I4, myCtr)  'Load the index of the array into the stack

      ' Build EvalOp sequence for each expression in the array and the generates IL for the EvalOp sequence
      Evaluate(currExpressionString, currILGen, hWndContext, True, evaluationSteps, dataTypeToReturn, GetType(Object))
      EvalOp.GenerateAllIL(evaluationSteps)

      ' Item ref and value of expression will be on the stack
      currILGen.Emit(OpCodes.Stelem_Ref)       ' assumes value of evaluation (top of the stack) is the type of the array!

      myCtr = myCtr + 1
      ' The shared step list is reset for each expression so that the next GenerateAllIL emits
      ' only the next expression's steps.
      evaluationSteps.Clear()
    Next
    currILGen.Emit(OpCodes.Ret)
    'The following represents the IL you should now have created. IF VB IL dumping happens, LDLOC.1 is stored as LDLOC_1 below
    '  L_0005: ldarg.2
    '  L_0006: ldc.i4.0 
    '  L_0007: ldstr "CT02"
    '  L_000c: ldc.i4.1 
    '  L_000d: ldarg.1 
    '  L_000e: ldfld class [prolib]Elmerio.TD.Runtime.SalApplication [prolib]Elmerio.TD.Runtime.NumberDate.SalRuntimeSystem::CurrentSalApplication
    '  L_0013: callvirt instance valuetype Elmerio.TD.Runtime.NumberDate.SalNumber [prolib]Elmerio.TD.Runtime.SalApplication::LookupTable(string, bool)
    '  L_0018: box [System]System.Decimal
    '  L_001d: stelem.ref 

    'Notes:
    'ldarg.2 is load the output pointer to object() parameter of the delegate onto the stack
    'ldc.i4.0 is load the index of 0 
    'ldstr "CT02" is push the (Name of) string ML Lookup to be evaluated onto the stack
    'ldc.i4.1 is push the use literal value flag onto the stack
    'ldarg.1  is load the window context onto the stack
    'ldfld class [prolib]Elmerio.TD.Runtime.SalApplication [prolib]Elmerio.TD.Runtime.NumberDate.SalRuntimeSystem::CurrentSalApplication is LDFLD - get the field of the object that is on TOS
    ' Regular call to LookupTable would be....   CurrentSalApplication.LookupTable(NameofML, UseLiteralValue)
    'callvirt instance valuetype Elmerio.TD.Runtime.NumberDate.SalNumber [prolib]Elmerio.TD.Runtime.SalApplication::LookupTable(string, bool) - Instance call to the LookupTable method with 2 parameters
    'box [System]System.Decimal - the method returns a value type - need to convert to an objecht at this position
    'stelem.ref  - store the reference in the assay.
    Return CType(myMethod.CreateDelegate(GetType(GetDataArrayDelegate)), GetDataArrayDelegate)

  End Function


  ''' <summary>
  ''' Replaces the shared dictionary and constants table. Only Runtime is supported; any other
  ''' value throws before anything is replaced.
  ''' </summary>
  Public Shared Sub SetupDataDictionary(ByVal dataDictType As SalDataDictType)
    Select Case dataDictType
      Case SalDataDictType.Runtime
        DataDict = New SalDataDictRunTime
        DataDict.InitializeRenames()
        DataDict.InitializeCaches()
      Case SalDataDictType.Generated
        Throw New SalEvaluatorException("Generated Data Dictionary is not currently supported.")
      Case Else
        Throw New SalEvaluatorException("SalDataDictType " & dataDictType.ToString & " is not currently supported.")
    End Select
    ' The constants table is rebuilt on every successful setup. LookupSystemVar uses it for
    ' names outside its fixed list.
    _salConstants = New SalConstantsLookUp
  End Sub


  ''' <summary>
  ''' Setting Nothing is allowed. CompileAndEvaluate and AddGlobal test for it; the lookup methods
  ''' do not.
  ''' </summary>
  Public Shared Property DataDict() As ISalDataDictionary
    Set(ByVal Value As ISalDataDictionary)
      _salDataDictionary = Value
    End Set
    Get
      Return _salDataDictionary
    End Get
  End Property

  ''' <summary>
  ''' This is the same shared slot as EvalOp.ILGen, and it is process-wide.
  ''' </summary>
  Public Shared Property ILGen() As ILGenerator
    Get
      Return EvalOp.ILGen
    End Get
    Set(ByVal value As ILGenerator)
      EvalOp.ILGen = value
    End Set
  End Property

  '-----------------------------------------------------------------------------------------------------------------------
  '-----------------------------------------------------------------------------------------------------------------------
  '  PROPERITES AND METHODS FOR HANDLING REFERENCE LOOKUP AND REFERNCE TO LATE BINDING OBJECTS
  '-----------------------------------------------------------------------------------------------------------------------
  '-----------------------------------------------------------------------------------------------------------------------

  ''' <summary>
  ''' Builds the evaluation steps for setting an object, given by the salRef, to the value on TOS 
  ''' </summary>
  ''' <param name="salRef">A String representing an object reference.</param>
  ''' <param name="myILGenerator">IL Generator where the code is to be generate</param>
  ''' <param name="currContext">Information on the current context in the code</param>
  ''' <param name="UseValue">Flag used to get values for objects of SalControls and the
  ''' like.</param>
  ''' <param name="evaluationSteps">The EvalOp list that is to hold the evaluation steps.</param>
  ''' <param name="dataType">The data type of the variable to be set with the data</param>
  <ReflectionPermissionAttribute(SecurityAction.Demand, _
  Flags:=ReflectionPermissionFlag.TypeInformation Or ReflectionPermissionFlag.MemberAccess Or ReflectionPermissionFlag.ReflectionEmit Or ReflectionPermissionFlag.RestrictedMemberAccess)> _
 Public Shared Sub LookupRef(ByVal salRef As String, ByVal myILGenerator As ILGenerator, ByVal currContext As SalContext, ByVal UseValue As [Boolean], ByVal evaluationSteps As List(Of EvalOp), ByRef dataType As Type, ByVal VarPosition As Int16?, ByVal setDataType As System.Type)

    Dim lookupErrorMessage As String = String.Empty
    Dim salRefTree As SalExpression = Nothing
    Try
      Dim currSalParser As New SalParser()
      ' Parser exceptions are wrapped so callers see one exception type; a SalParserException
      ' keeps its message in the text.
      salRefTree = currSalParser.Parse(salRef, False, lookupErrorMessage, Nothing)
    Catch parserError As SalParserException
      Throw New SalEvaluatorException("Parser failed to parse: " & salRef & "  Reason: " & parserError.Message, parserError)
    Catch exp As Exception
      Throw New SalEvaluatorException("Parser failed to parse: " & salRef, exp)
    End Try
    EvalOp.ILGen = myILGenerator
    ' Only a reference is accepted; a literal or an expression with operators is rejected here.
    Dim lookRefTree As SalReference = TryCast(salRefTree, SalReference)
    If Not lookRefTree Is Nothing Then
      LookupAnyRef(lookRefTree, currContext, UseValue, evaluationSteps, dataType, VarPosition, setDataType)
    Else
      Throw New SalEvaluatorException("Expression to evaluate is not a reference and cannot be handled by LookupRef.")
    End If
  End Sub

  ''' <summary>
  ''' Builds the evaluation steps for an object or function called, given by the salRef
  ''' </summary>
  ''' <param name="salRef">A SalReference for an object reference.</param>
  ''' <param name="currContext">Information on the current context in the code</param>
  ''' <param name="UseValue">Flag used to get values for objects of SalControls and the
  ''' like.</param>
  ''' <param name="evaluationSteps">The EvalOp list that is to hold the evaluation steps.</param>
  ''' <param name="dataType">The data type of the variable to be set with the data</param>
  <ReflectionPermissionAttribute(SecurityAction.Demand, _
    Flags:=ReflectionPermissionFlag.TypeInformation Or ReflectionPermissionFlag.MemberAccess Or ReflectionPermissionFlag.ReflectionEmit Or ReflectionPermissionFlag.RestrictedMemberAccess)> _
  Public Shared Sub LookupAnyRef(ByVal salRef As SalReference, ByVal currContext As SalContext, ByVal UseValue As [Boolean], ByVal evaluationSteps As List(Of EvalOp), ByRef dataType As Type, ByVal VarPosition As Int16?, ByVal setDataType As System.Type)
    Dim fcnArgs As List(Of SalExpression)
    Dim callAsMethod As Boolean = False
    Dim fcnInfo As MethodInfo = Nothing

    If salRef Is Nothing Then
      Throw New SalEvaluatorException("The first argument of LookupRef() cannot be null/Nothing.")
    End If
    ' A call is unwrapped to its target name. The arguments are handled only after the name is
    ' resolved, so any instance context the lookup pushes sits below them.
    If TypeOf (salRef) Is SalFunctionCall Then
      callAsMethod = True
      fcnArgs = CType(salRef, SalFunctionCall).Args
      salRef = CType(salRef, SalFunctionCall).FunReference
    End If

    Dim simpleSalRef As SalReferenceSimple = TryCast(salRef, SalReferenceSimple)
    If Not simpleSalRef Is Nothing Then
      LookupSimpleRef(simpleSalRef, currContext, UseValue, evaluationSteps, dataType, VarPosition, setDataType, fcnInfo)
      If callAsMethod Then
        GenerateMethodEvalSteps(evaluationSteps, fcnInfo, currContext, fcnArgs)
      End If
    Else
      Dim complexSalRef As SalReferenceComplex = TryCast(salRef, SalReferenceComplex)
      If Not complexSalRef Is Nothing Then
        If callAsMethod = False Then
          LookupComplexRef(complexSalRef, currContext, UseValue, evaluationSteps, dataType, VarPosition, setDataType)
        Else
          Throw New SalEvaluatorException("SalEvaluator does not support dotted-reference function calls yet.")
        End If
      Else
        Throw New SalEvaluatorException("SalEvaluator does not support function calls yet.")
      End If
    End If
  End Sub

  ''' <summary>
  ''' Builds the evaluation steps for an object or function called, given by the salRef
  ''' </summary>
  ''' <param name="salRef">A SalReferenceSimple for an object reference.</param>
  ''' <param name="currContext">Information on the current context in the code</param>
  ''' <param name="UseValue">Flag used to get values for objects of SalControls and the
  ''' like.</param>
  ''' <param name="evaluationSteps">The EvalOp list that is to hold the evaluation steps.</param>
  ''' <param name="dataType">The data type of the variable to be set with the data</param>
  ''' <param name="fcnInfo">If a function, reflection info to invoke the function</param>
  <ReflectionPermissionAttribute(SecurityAction.Demand, _
    Flags:=ReflectionPermissionFlag.TypeInformation Or ReflectionPermissionFlag.MemberAccess Or ReflectionPermissionFlag.ReflectionEmit Or ReflectionPermissionFlag.RestrictedMemberAccess)> _
  Public Shared Sub LookupSimpleRef(ByVal salRef As SalReferenceSimple, ByVal currContext As SalContext, ByVal UseValue As [Boolean], ByVal evaluationSteps As List(Of EvalOp), ByRef dataType As Type, ByVal VarPosition As Int16?, ByVal setDataType As System.Type, ByRef fcnInfo As MethodInfo)

    If salRef Is Nothing Then
      Throw New System.NullReferenceException("The first argument of LookupRef() cannot be null/Nothing.")
    End If
    If evaluationSteps Is Nothing Then
      Throw New System.NullReferenceException("evaluationSteps must be instantiated.")
    End If
    ' Search order: system names and constants; the function's own context; the current context
    ' (variable, then function); a column's parent grid; the control's top-level window, plus
    ' one more level for a nested control; the MyItem name form; the MDI; globals (variable,
    ' then function); and last, a late-bound lookup from a window context. The first match wins,
    ' so this order also decides which name shadows which. System names and constants shadow a
    ' variable of the same name in every scope.
    If LookupSystemVar(salRef, currContext, UseValue, evaluationSteps, dataType, VarPosition, setDataType) = True Then
      Exit Sub
    End If

    Dim staticFound As Boolean = False
    Dim staticList As System.Collections.Generic.List(Of EvalOp)
    Dim isStaticElement As Boolean
    Dim onNestedControl As Boolean
    Dim myMemInfo As MemberInfo = Nothing
    Dim inFunctionContext As Boolean
    Dim foundClassName As String = ""

    'Lookup the current SAL Self Context
    Dim currSelfCtx As IVariableLookup = currContext.CodeContext
    Dim currSelfCol As IVarLookupColumn
    Dim currSelfControl As IVarLookupControl
    Dim currSelfParent As IVarLookupParent
    Dim currSelfTopLevelBaseCtx As IVarLookupTopLevel
    Dim myBool As Boolean
    Dim onInheritance As Boolean

    'Test 0  a function's own context
    If TypeOf (currSelfCtx) Is SalFunctionContext Then
      ' inFunctionContext records that the code runs in a function context. Later scopes then reach
      ' the window through the function's parent instead of loading the context directly.
      inFunctionContext = True
      staticFound = DataDict.LookupVariable(currSelfCtx.GetType(), salRef.Name, myMemInfo, dataType, isStaticElement)
      If staticFound Then
        ' An instance member needs the function context on the stack; a static member needs
        ' nothing.
        If isStaticElement = False Then evaluationSteps.Add(New EvalOpLoadContext(currSelfCtx.GetType(), EvalContextType.ChildWindowObj))
        If VarPosition.HasValue Then
          GetEvalOpSetField(salRef, myMemInfo, currContext, UseValue, evaluationSteps, dataType, VarPosition, setDataType)
        Else
          GetEvalOpLoadField(salRef, myMemInfo, currContext, UseValue, evaluationSteps, dataType, setDataType)
        End If
        Exit Sub
      End If
      ' The function context's type name is kept for the MyItem name form tried later.
      foundClassName = currSelfCtx.GetType().Name
      ' From here on the host is searched as if the code ran in it.
      currSelfCtx = CType(currSelfCtx, SalFunctionContext).GetHost()
    End If

    If TypeOf (currSelfCtx) Is IVariableLookup Then
      ' Test 1A - search as if variable  in the current context
      'first check for the variable
      staticList = New List(Of EvalOp)
      staticFound = DataDict.LookupVariable(currSelfCtx.GetType(), salRef.Name, myMemInfo, dataType, isStaticElement, currSelfCtx.GetType(), staticList)
      If staticFound Then
        If isStaticElement = False Then
          If inFunctionContext Then
            evaluationSteps.Add(New EvalOpLoadContext(currSelfCtx.GetType(), EvalContextType.FunctionCtxParent)) 'the function's parent
          Else
            evaluationSteps.Add(New EvalOpLoadContext(currSelfCtx.GetType(), EvalContextType.ChildWindowObj))
          End If
          ' Only the first step the dictionary supplies is added after the context load.
          If staticList.Count > 0 Then evaluationSteps.Add(staticList(0))
        End If
        If VarPosition.HasValue Then
          GetEvalOpSetField(salRef, myMemInfo, currContext, UseValue, evaluationSteps, dataType, VarPosition, setDataType)
        Else
          GetEvalOpLoadField(salRef, myMemInfo, currContext, UseValue, evaluationSteps, dataType, setDataType)
        End If
        Exit Sub
      End If

      ' Test 1B - search as if function in the Window Context
      staticFound = DataDict.LookupFunction(currSelfCtx.GetType(), salRef.Name, myMemInfo, dataType, isStaticElement)
      ' A function match only sets fcnInfo and pushes the instance the call needs. The arguments
      ' and the invoke step are added by LookupAnyRef.
      If staticFound Then
        fcnInfo = CType(myMemInfo, MethodInfo)
        If isStaticElement = False Then
          If inFunctionContext Then
            evaluationSteps.Add(New EvalOpLoadContext(currSelfCtx.GetType(), EvalContextType.FunctionCtxParent))
          Else
            evaluationSteps.Add(New EvalOpLoadContext(currSelfCtx.GetType(), EvalContextType.ChildWindowObj))
          End If
        End If
        Exit Sub
      End If
    End If

    '  --- Start of searching for parent of MDI and Parent MDI column context

    'Test 2 if in column, check parent grid (if exists in column) context
    currSelfCol = TryCast(currSelfCtx, IVarLookupColumn)
    If Not currSelfCol Is Nothing Then
      currSelfParent = currSelfCol.GetParentGrid()
      If Not currSelfParent Is Nothing Then
        staticFound = DataDict.LookupVariable(currSelfParent.GetType(), salRef.Name, myMemInfo, dataType, isStaticElement)
        If staticFound Then
          If isStaticElement = False Then
            evaluationSteps.Add(New EvalOpLoadContext(currSelfParent.GetType(), EvalContextType.ParentWindowObj))
          End If
          If VarPosition.HasValue Then
            GetEvalOpSetField(salRef, myMemInfo, currContext, UseValue, evaluationSteps, dataType, VarPosition, setDataType)
          Else
            GetEvalOpLoadField(salRef, myMemInfo, currContext, UseValue, evaluationSteps, dataType, setDataType)
          End If
          Exit Sub
        End If
      End If
    End If

    '  --- End of searching for parent of MDI and Parent MDI column context

    '  --- Start of searching window of a control

    'Test 3 if in a control is parent / field elements are  in win context
    currSelfControl = TryCast(currSelfCtx, IVarLookupControl)
    If Not currSelfControl Is Nothing Then
      currSelfTopLevelBaseCtx = GetTopLevel(currSelfControl)
      If Not currSelfTopLevelBaseCtx Is Nothing Then


        '  --- Start of searching for control in window parent's context

        ' Test 3A - search as if variable  in the parent context
        staticList = New List(Of EvalOp)
        staticFound = DataDict.LookupVariable(currSelfTopLevelBaseCtx.GetType(), salRef.Name, myMemInfo, dataType, isStaticElement, currSelfTopLevelBaseCtx.GetType(), staticList)
        If staticFound Then
          If isStaticElement = False Then
            ' need to load the parent context

            ' Check if in immediate control's parent's context, need to get parent
            myBool = IsSubclassOf(currSelfControl.GetType(), GetType(IVarLookupParent), onInheritance)
            ' From a function, the path starts at the function's parent and climbs one level: to
            ' IVarLookupWindow when the control is not a parent, or to the top-level type when
            ' it is. Otherwise the parent window is loaded directly, and only a control that is
            ' itself a parent climbs one more level.
            If inFunctionContext Then
              evaluationSteps.Add(New EvalOpLoadContext(GetType(IVarLookupControl), EvalContextType.ParentWindowObj))
              If Not myBool Then evaluationSteps.Add(New EvalOpGetParent(GetType(IVarLookupWindow)))
            Else
              evaluationSteps.Add(New EvalOpLoadContext(GetType(IVarLookupWindow), EvalContextType.ParentWindowObj))
            End If
            If myBool Then evaluationSteps.Add(New EvalOpGetParent(currSelfTopLevelBaseCtx.GetType))
          End If

          If VarPosition.HasValue Then
            GetEvalOpSetField(salRef, myMemInfo, currContext, UseValue, evaluationSteps, dataType, VarPosition, setDataType)
          Else
            GetEvalOpLoadField(salRef, myMemInfo, currContext, UseValue, evaluationSteps, dataType, setDataType)
          End If
          Exit Sub
        End If
        ' Test 3B - is a field of a control below the current control. 

        If TypeOf (currSelfTopLevelBaseCtx) Is IVarLookupControl Then
          ' onNestedControl makes the late-bound fallback below climb the same extra level.
          onNestedControl = True
          currSelfTopLevelBaseCtx = GetTopLevel(CType(currSelfTopLevelBaseCtx, IVarLookupControl))
          staticFound = DataDict.LookupVariable(currSelfTopLevelBaseCtx.GetType(), salRef.Name, myMemInfo, dataType, isStaticElement)
          If staticFound Then
            If isStaticElement = False Then
              If inFunctionContext Then
                evaluationSteps.Add(New EvalOpLoadContext(GetType(IVarLookupControl), EvalContextType.ParentWindowObj))
                evaluationSteps.Add(New EvalOpGetParent(currSelfTopLevelBaseCtx.GetType))
              Else
                evaluationSteps.Add(New EvalOpLoadContext(currSelfTopLevelBaseCtx.GetType, EvalContextType.ParentWindowObj))
              End If
              ' A nested control needs the extra parent step and a cast to the outer window's
              ' type before the field step.
              evaluationSteps.Add(New EvalOpGetParent(dataType))
              evaluationSteps.Add(New EvalOpCastRef(currSelfTopLevelBaseCtx.GetType))
            End If
            If VarPosition.HasValue Then
              GetEvalOpSetField(salRef, myMemInfo, currContext, UseValue, evaluationSteps, dataType, VarPosition, setDataType)
            Else
              GetEvalOpLoadField(salRef, myMemInfo, currContext, UseValue, evaluationSteps, dataType, setDataType)
            End If
            Exit Sub
          End If
        End If
        '  --- End of searching for control in window parent's context
      End If
    Else
      currSelfTopLevelBaseCtx = Nothing
    End If

    '
    ' Fix up MyItem, MyControl type names from current class.
    '
    'This code looks resolves MyXXXX by appending the rest of the items onto current SalItem
    'Typically used as part of a FOR ALL variables in where ... do 
    '   reference and we are in MyItem context

    If Not foundClassName = "" And TypeOf (currSelfCtx) Is IVariableLookup Then
      foundClassName = foundClassName.Substring(4)
      If foundClassName.IndexOf("$") > 0 Then foundClassName = foundClassName.Substring(0, foundClassName.IndexOf("$"))
      foundClassName = foundClassName + "$" + salRef.Name
      staticFound = DataDict.LookupVariable(currSelfCtx.GetType(), foundClassName, myMemInfo, dataType, isStaticElement)
      If staticFound Then
        If VarPosition.HasValue Then
          GetEvalOpSetField(salRef, myMemInfo, currContext, UseValue, evaluationSteps, dataType, VarPosition, setDataType)
        Else
          GetEvalOpLoadField(salRef, myMemInfo, currContext, UseValue, evaluationSteps, dataType, setDataType)
        End If
        Exit Sub
      End If
    End If

    ' This is reached only when the code context was a control with a top-level window. That
    ' window's MDI is searched next.
    If Not currSelfTopLevelBaseCtx Is Nothing Then

      'Lookup the current main window - or other item that is a parent
      currSelfCtx = currSelfTopLevelBaseCtx.GetMDI()
      If Not currSelfCtx Is Nothing Then
        staticFound = DataDict.LookupVariable(currSelfCtx.GetType(), salRef.Name, myMemInfo, dataType, isStaticElement)
      End If
      If staticFound Then
        If isStaticElement = False Then
          If inFunctionContext Then
            evaluationSteps.Add(New EvalOpLoadContext(GetType(IVarLookupControl), EvalContextType.ParentWindowObj))
            evaluationSteps.Add(New EvalOpGetParent(currSelfCtx.GetType()))
          Else
            evaluationSteps.Add(New EvalOpLoadContext(currSelfCtx.GetType(), EvalContextType.MDI))
          End If
        End If
        If VarPosition.HasValue Then
          GetEvalOpSetField(salRef, myMemInfo, currContext, UseValue, evaluationSteps, dataType, VarPosition, setDataType)
        Else
          GetEvalOpLoadField(salRef, myMemInfo, currContext, UseValue, evaluationSteps, dataType, setDataType)
        End If
        Exit Sub
      End If
    End If

    ' Test 7 global lookup
    staticFound = DataDict.LookupVariable(salRef.Name, myMemInfo, dataType, isStaticElement)
    ' Globals are found by name alone, with no context step.
    If staticFound Then
      If VarPosition.HasValue Then
        GetEvalOpSetField(salRef, myMemInfo, currContext, UseValue, evaluationSteps, dataType, VarPosition, setDataType)
      Else
        GetEvalOpLoadField(salRef, myMemInfo, currContext, UseValue, evaluationSteps, dataType, setDataType)
      End If
      Exit Sub
    End If

    ' A global function only sets fcnInfo. LookupAnyRef adds the arguments and the invoke.
    staticFound = DataDict.LookupFunction(salRef.Name, myMemInfo, dataType, isStaticElement)
    If staticFound Then
      fcnInfo = CType(myMemInfo, MethodInfo)
      Exit Sub
    End If

    'Test 8 last chance, late bind  (currently this is usefull for win5 variables[], wParam, lParam)
    If TypeOf (currContext.CodeContext) Is IVarLookupWindow Then
      ' Late binding works only from a window context. The name is resolved at run time and
      ' typed Object, so a missing member or a wrong type only shows up when the generated
      ' method runs.
      evaluationSteps.Add(New EvalOpLoadContext(GetType(IVarLookupParent), EvalContextType.ParentWindowObj))
      If onNestedControl Then
        evaluationSteps.Add(New EvalOpGetParent(GetType(IVarLookupParent)))
      End If
      dataType = GetType(Object)
      If VarPosition.HasValue Then
        evaluationSteps.Add(New EvalOpSetLateAnyForm(salRef.Name, VarPosition.Value, setDataType))
      Else
        evaluationSteps.Add(New EvalOpLoadLateAnyForm(salRef.Name, setDataType))
      End If
    Else
      Throw New SalEvaluatorException("Unable to find referenced object.")
    End If
  End Sub

  ''' <summary>
  ''' Generate the extra evaluation steps for a method call.
  ''' </summary>
  ''' <param name="evaluationSteps">The EvalOp list that is to hold the evaluation steps.</param>
  ''' <param name="fcnInfo">Information on the method</param>
  ''' <param name="tryContext">The Item names in this reference.</param>
  ''' <param name="fcnArgs">The arguments for in the method call.</param>
  Private Shared Sub GenerateMethodEvalSteps(ByVal evaluationSteps As List(Of EvalOp), ByVal fcnInfo As MethodInfo, _
                                             ByVal tryContext As SalContext, ByVal fcnArgs As List(Of SalExpression))
    Dim fcnParams As ParameterInfo()
    Dim argCnt As Integer
    Dim parameterIndx As Integer

    fcnParams = fcnInfo.GetParameters()
    Dim hasWinCtxParam As Boolean = False
    Dim methCallParamType As Type = Nothing
    ' A last parameter named SAL$WinCtx is not written in the script call; it is filled from
    ' hWndItem. Example: a method declared (a, b, SAL$WinCtx) is called from script with two
    ' arguments.
    If fcnParams.Count > 0 AndAlso fcnParams(fcnParams.Count - 1).Name = "SAL$WinCtx" Then
      hasWinCtxParam = True
      argCnt = fcnParams.Count - 1
    Else
      argCnt = fcnParams.Count
    End If
    ' The argument count must match exactly. Every declared parameter except SAL$WinCtx counts,
    ' including optional ones.
    If fcnArgs.Count <> argCnt Then
      Throw New SalEvaluatorException("Function call has wrong number of arguments")
    End If
    For parameterIndx = 0 To argCnt - 1
      ' Each argument is evaluated to its parameter's type and pushed in declaration order, so
      ' the stack matches the parameter list from left to right. methCallParamType is
      ' overwritten on every pass.
      Evaluate(fcnArgs(parameterIndx), tryContext, True, evaluationSteps, methCallParamType, fcnParams(parameterIndx).ParameterType)
    Next
    ' The window context is pushed last because that is where its parameter sits.
    If hasWinCtxParam Then
      ' Have to pass window handle of current window context.
      AddWinCtxArgToMethodCall(evaluationSteps, tryContext)
    End If
    ' The invoke step follows any instance context that LookupSimpleRef pushed and all the
    ' arguments, so the instance lies beneath the arguments on the stack.
    evaluationSteps.Add(New EvalOpInvokeMethod(fcnInfo))
  End Sub

  ''' <summary>
  '''   Add a window context argument to the arglist on the IL stack. 
  ''' </summary>
  ''' <param name="evaluationSteps">
  ''' The eval step list
  ''' </param>
  ''' <param name="tryContext">
  '''   The window context trying to be retrieved.
  ''' </param>
  Private Shared Sub AddWinCtxArgToMethodCall(ByVal evaluationSteps As List(Of EvalOp), ByVal tryContext As SalContext)
    If TypeOf (tryContext.hWndItem) Is IVarLookupWindow Then
      'found a valid current windows context.
      ' Pass window definition as first parameter.
      evaluationSteps.Add(New EvalOpLoadContext(tryContext.hWndItem.GetType, EvalContextType.ChildWindowObj, True))
    Else
      Throw New SalEvaluatorException("Function called from an unsupported scope")
    End If
  End Sub

  ''' <summary>
  ''' Builds the evaluation steps for an object, given by the salRef
  ''' </summary>
  ''' <param name="salRef">A String representing an object reference.</param>
  ''' <param name="currContext">Information on the current context in the code</param>
  ''' <param name="UseValue">Flag used to get values for objects of SalControls and the
  ''' like.</param>
  ''' <param name="evaluationSteps">The EvalOp list that is to hold the evaluation steps.</param>
  ''' <param name="dataType">The data type of the variable to be set with the data</param>
  <ReflectionPermissionAttribute(SecurityAction.Demand, _
    Flags:=ReflectionPermissionFlag.TypeInformation Or ReflectionPermissionFlag.MemberAccess Or ReflectionPermissionFlag.ReflectionEmit Or ReflectionPermissionFlag.RestrictedMemberAccess)> _
 Public Shared Sub LookupComplexRef(ByVal salRef As SalReferenceComplex, ByVal currContext As SalContext, ByVal UseValue As [Boolean], ByVal evaluationSteps As List(Of EvalOp), ByRef dataType As Type, ByVal VarPosition As Int16?, ByVal setDataType As System.Type)

    Dim leftPartContext As Type = Nothing
    Dim middleRef As SalReferenceSimple = Nothing
    Dim evState As EvalState
    Dim leftPartClassContext As System.Type = Nothing
    Dim baseClassContext As Type = Nothing

    If salRef Is Nothing Then
      Throw New SalEvaluatorException("The first argument of LookupRef() cannot be null/Nothing.")
    End If
    If evaluationSteps Is Nothing Then
      Throw New SalEvaluatorException("evaluationSteps must be instantiated.")
    End If

    ' Example: for a.b.c, the left part a.b is resolved first, leaving the instance or class for
    ' b and an evaluation state. Then c is resolved against that.
    LookupRefLeft(salRef.Left, Nothing, leftPartContext, currContext, evaluationSteps, evState, baseClassContext)
    LookupRefUltimate(salRef.Right, leftPartContext, currContext, evaluationSteps, evState, UseValue, dataType, _
                      VarPosition, setDataType, baseClassContext)
  End Sub

  ''' <summary>
  ''' Builds the evaluation steps for setting an object, given by the salRef, to the value on TOS 
  ''' </summary>
  ''' <param name="express">A String representing am expression to evaluate.</param>
  ''' <param name="myILGenerator">IL Generator where the code is to be generate</param>
  ''' <param name="currContext">Information on the current context in the code</param>
  ''' <param name="UseValue">Flag used to get values for objects of SalControls and the
  ''' like.</param>
  ''' <param name="evaluationSteps">The EvalOp list that is to hold the evaluation steps.</param>
  ''' <param name="dataType">The data type of the variable to be set with the data</param>
  <ReflectionPermissionAttribute(SecurityAction.Demand, _
    Flags:=ReflectionPermissionFlag.TypeInformation Or ReflectionPermissionFlag.MemberAccess Or ReflectionPermissionFlag.ReflectionEmit Or ReflectionPermissionFlag.RestrictedMemberAccess)> _
 Public Shared Sub Evaluate(ByVal express As String, ByVal myILGenerator As ILGenerator, ByVal currContext As SalContext, ByVal UseValue As [Boolean], ByVal evaluationSteps As List(Of EvalOp), ByRef dataType As Type, ByVal setDataType As Type)

    Dim lookupErrorMessage As String = String.Empty
    Dim salExpr As SalExpression = Nothing
    Try
      Dim currSalParser As New SalParser()
      ' All parser exceptions, including SalParserException, are wrapped as
      ' SalEvaluatorException with the original kept as the inner exception.
      salExpr = currSalParser.Parse(express, False, lookupErrorMessage, Nothing)
    Catch e As Exception
      Throw New SalEvaluatorException("Parser failed to parse: " & express, e)
    End Try
    ' The generator is recorded for the steps that the caller emits later.
    EvalOp.ILGen = myILGenerator
    If Not salExpr Is Nothing Then
      Evaluate(salExpr, currContext, UseValue, evaluationSteps, dataType, setDataType)
    Else
      Throw New SalEvaluatorException("Parser failed to parse: " & express)
    End If
  End Sub

  ''' <summary>
  ''' Builds the evaluation steps for setting an object, given by the salRef, to the value on TOS 
  ''' </summary>
  ''' <param name="express">The parsed expression to evaluate.</param>
  ''' <param name="currContext">Information on the current context in the code</param>
  ''' <param name="UseValue">Flag used to get values for objects of SalControls and the
  ''' like.</param>
  ''' <param name="evaluationSteps">The EvalOp list that is to hold the evaluation steps.</param>
  ''' <param name="dataType">The data type of the variable to be set with the data</param>
  <ReflectionPermissionAttribute(SecurityAction.Demand, _
    Flags:=ReflectionPermissionFlag.TypeInformation Or ReflectionPermissionFlag.MemberAccess Or ReflectionPermissionFlag.ReflectionEmit Or ReflectionPermissionFlag.RestrictedMemberAccess)> _
  Public Shared Sub Evaluate(ByVal express As SalExpression, ByVal currContext As SalContext, ByVal UseValue As [Boolean], ByVal evaluationSteps As List(Of EvalOp), ByRef dataType As Type, ByVal setDataType As Type)
    Dim salRef As SalReference
    Dim varPosition As Int16?

    If evaluationSteps Is Nothing Then
      Throw New System.NullReferenceException("evaluationSteps must be instantiated.")
    End If
    salRef = TryCast(express, SalReference)
    If Not salRef Is Nothing Then
      ' varPosition is never assigned in this method. A reference reached through this overload
      ' therefore always takes the load path, never a set path.
      LookupAnyRef(salRef, currContext, UseValue, evaluationSteps, dataType, varPosition, setDataType)
      Exit Sub
    End If
    Dim salLiteral As SalLiteral = TryCast(express, SalLiteral)
    If Not salLiteral Is Nothing Then
      Evaluate(salLiteral, evaluationSteps, dataType, setDataType)
      Exit Sub
    End If
    Dim salExprOp As SalExpressionOp = TryCast(express, SalExpressionOp)
    If Not salExprOp Is Nothing Then
      SalExpressionOp.Evaluate(salExprOp, currContext, UseValue, evaluationSteps, dataType, setDataType)
      Exit Sub
    End If
    Throw New SalEvaluatorException("Evalation of Expressions with Operators not yet supported.")
  End Sub

  ''' <summary>
  ''' Evaluate a Sal Literal Expression and create the eval steps
  ''' </summary>
  ''' <param name="literal">the literal expression to evaluate</param>
  ''' <param name="evaluationSteps">The eval step list to add too</param>
  ''' <param name="datatype">The data type of the return value.</param>
  <ReflectionPermissionAttribute(SecurityAction.Demand, _
   Flags:=ReflectionPermissionFlag.TypeInformation Or ReflectionPermissionFlag.MemberAccess Or ReflectionPermissionFlag.ReflectionEmit Or ReflectionPermissionFlag.RestrictedMemberAccess)> _
  Public Shared Sub Evaluate(ByVal literal As SalLiteral, ByVal evaluationSteps As List(Of EvalOp), ByRef datatype As Type, ByVal setDataType As Type)
    If evaluationSteps Is Nothing Then
      Throw New SalEvaluatorException("evaluationSteps must be instantiated.")
    End If
    Select Case literal.DataType
      Case TokenDataType.TokenDataInteger
        ' CLng converts the literal text; a value beyond the Int64 range raises
        ' OverflowException.
        evaluationSteps.Add(New EvalOpLoadLiteralInt(CLng(literal.Text), setDataType))
        ' With a set type, the step converts the value and reports that type. Without one, the
        ' natural type is reported; for example, Int64 for a whole number.
        If setDataType Is Nothing Then datatype = GetType(Int64) Else datatype = setDataType
      Case TokenDataType.TokenDataDecimal, TokenDataType.TokenDataFloat
        evaluationSteps.Add(New EvalOpLoadLiteralDec(literal.Text, setDataType))
        If setDataType Is Nothing Then datatype = GetType(Decimal) Else datatype = setDataType
      Case TokenDataType.TokenDataString
        evaluationSteps.Add(New EvalOpLoadLiteralString(literal.Text, setDataType))
        If setDataType Is Nothing Then datatype = GetType(String) Else datatype = setDataType
      Case TokenDataType.TokenDataDate
        evaluationSteps.Add(New EvalOpLoadLiteralDate(setDataType, literal.Text))
        If setDataType Is Nothing Then datatype = GetType(SalDate) Else datatype = setDataType
      Case Else
        Throw New SalEvaluatorException("Evaluation of literals other than longs, decimals & strings not yet supported.")
    End Select
  End Sub

  ''' <summary>
  ''' Shows an evaluation error. Only this method names the WPF message box, so evaluation runs
  ''' where WPF is missing as long as errors are inhibited.
  ''' </summary>
  <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
  Private Shared Sub ShowEvalError(ByVal msg As String)
    System.Windows.MessageBox.Show(msg, "Team Developer", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
  End Sub
  Public Shared Function CompileAndEvaluate(ByVal strExpression As String, ByRef nError As SalDecimal, ByRef nErrorPos As SalDecimal, _
                                        ByRef nReturn As SalDecimal, ByRef strReturn As String, ByRef dtReturn As SalDate, ByRef hWndReturn As IVarLookupWindow, _
                                        ByVal bInhibitErrors As Boolean, ByVal strContext As String) As Int64
    ' An unknown context name returns 0 without writing nError or showing a message, even when
    ' errors are not inhibited.
    Dim cntxt As SalContext = Flat.Sal.LookupContext(strContext)
    If cntxt Is Nothing Then Return 0
    Return CompileAndEvaluate(strExpression, nError, nErrorPos, nReturn, strReturn, dtReturn, hWndReturn, bInhibitErrors, cntxt, cntxt)
  End Function

  ''' <summary>
  ''' These are the return codes of CompileAndEvaluate: 1 number, 2 string, 3 date, 4 handle, 99
  ''' Set, 100 If. A return of 0 means no result was produced.
  ''' </summary>
  Public Const EVAL_If As Int64 = 100

  Public Const EVAL_Number As Int64 = 1
  Public Const EVAL_String As Int64 = 2
  Public Const EVAL_Date As Int64 = 3
  Public Const EVAL_Handle As Int64 = 4
  Public Const EVAL_Set As Int64 = 99
  Public Const EVAL_Template As Int64 = 5
  <ReflectionPermissionAttribute(SecurityAction.Demand, _
    Flags:=ReflectionPermissionFlag.TypeInformation Or ReflectionPermissionFlag.MemberAccess Or ReflectionPermissionFlag.ReflectionEmit Or ReflectionPermissionFlag.RestrictedMemberAccess)> _
  Public Shared Function CompileAndEvaluate(ByVal strExpression As String, ByRef nError As SalDecimal, ByRef nErrorPos As SalDecimal, _
                                          ByRef nReturn As SalDecimal, ByRef strReturn As String, ByRef dtReturn As SalDate, ByRef hWndReturn As IVarLookupWindow, _
                                          ByVal bInhibitErrors As Boolean, ByVal strContext As SalContext, ByVal hWndItemContext As SalContext) As Int64
    'Expression can start with "Set" or "If" and variables or functions can be used

    Dim lookupErrorMessage As String = String.Empty
    Dim salRefTree As SalExpression = Nothing

    Dim strContextFinal As SalContext = SalContext.Combine(strContext, hWndItemContext)

    ' The shared constructor always creates the dictionary, so this branch is reached only after
    ' DataDict has been set to Nothing.
    If DataDict Is Nothing Then
      Dim msg As String = "Unable to use CompileAndEvaluate because Data Dictionary has not been created.  Call SalEvaluator.SetupDataDictionary(SalDataDictType.Runtime) on Application Startup."
      SalTrace.WriteLine("SalEvaluator", "CompileAndEvaluate", msg, System.Diagnostics.TraceLevel.Error)
      If Not bInhibitErrors Then ShowEvalError(msg)
      nError = EVAL_If
      Return 0
    End If

    Dim isIfStatement As Boolean
    Dim isSetStatement As Boolean
    ' The prefixes are matched case-sensitively and need a following space. "Set x = 1" is
    ' parsed as "x = 1", while "set x = 1" is parsed as a whole expression.
    If strExpression.StartsWith("Set ") Then
      strExpression = strExpression.Remove(0, 4)
      isSetStatement = True
    ElseIf strExpression.StartsWith("If ") Then
      strExpression = strExpression.Remove(0, 3)
      isIfStatement = True
    End If

    Try
      Dim currSalParser As New SalParser()
      salRefTree = currSalParser.Parse(strExpression, False, lookupErrorMessage, Nothing)
    Catch ex As Exception
      Dim msgErr As String
      ' Parse failures report 3641 for SalParserException and 1 for any other exception.
      ' Evaluation failures below report 2 and 3. Every failure returns 0.
      If TypeOf (ex) Is SalParserException Then
        nError = 3641
      Else
        nError = 1
      End If
      msgErr = "Unable to parse expression: " & strExpression & Constants.vbCr & _
                                  ex.Message
      ' The message box is shown only when errors are not inhibited. The trace is written either
      ' way.
      If Not bInhibitErrors Then ShowEvalError(msgErr)
      SalTrace.WriteLine("SalEvaluator", "CompileAndEvaluate", msgErr, System.Diagnostics.TraceLevel.Error)
      Return 0

    End Try

    Try
      If isSetStatement Then
        ' Set and If have their own paths. Anything else is evaluated as an expression, and the
        ' kind of its result is returned.
        Return CompileAndEvaluateSet(salRefTree, nError, bInhibitErrors, strContextFinal)
      ElseIf isIfStatement Then
        Return CompileAndEvaluateIf(salRefTree, nError, nReturn, bInhibitErrors, strContextFinal)
      End If

      ' No success path writes nError; it keeps the caller's value unless a failure sets it.
      Return CompileAndEvaluateExpression(salRefTree, nError, nReturn, strReturn, dtReturn, hWndReturn, bInhibitErrors, strContextFinal)

    Catch ex As Exception
      Dim msgEx As String
      If TypeOf (ex) Is SalEvaluatorException Then
        nError = 2
      Else
        nError = 3
      End If
      If isSetStatement Then
        msgEx = "Unable to evaluate Set statement: " & strExpression & Constants.vbCr & _
                                    ex.Message
      ElseIf isIfStatement Then
        msgEx = "Unable to evaluate If statement: " & strExpression & Constants.vbCr & _
                                    ex.Message
      Else
        msgEx = "Unable to evaluate expression: " & strExpression & Constants.vbCr & _
                                    ex.Message
      End If
      If Not bInhibitErrors Then ShowEvalError(msgEx)
      SalTrace.WriteLine("SalEvaluator", "CompileAndEvaluate", msgEx, System.Diagnostics.TraceLevel.Error)
      Return 0
    End Try

  End Function

  Private Shared Function CompileAndEvaluateExpression(ByVal oExpression As SalExpression, ByRef nError As SalDecimal, _
                                        ByRef nReturn As SalDecimal, ByRef strReturn As String, ByRef dtReturn As SalDate, ByRef hWndReturn As IVarLookupWindow, _
                                        ByVal bInhibitErrors As Boolean, ByVal strContext As SalContext) As Int64
    ' Steps are built with a set type of Nothing, so each keeps its natural type; for example, a
    ' whole-number literal stays Int64. The only conversion is the one added once the return
    ' type is known.
    Dim evaluationSteps As New List(Of EvalOp)
    Dim dataTypeToReturn As Type = Nothing
    Dim myMethod As DynamicMethod
    Dim myILGenerator As ILGenerator
    Dim evalBaseType As Int64

    'Generate the evaluation steps
    Evaluate(oExpression, strContext, True, evaluationSteps, dataTypeToReturn, Nothing)

    ' Get return type - numeric, string, etc.
    Dim methodRetType = TypeToReturnType(dataTypeToReturn, evalBaseType)

    'Create dynamic method for evaluation
    myMethod = New DynamicMethod("CompAndEvalMethod", methodRetType, New Type() {GetType(IVariableLookup), GetType(IVarLookupWindow)}, strContext.cxtModule, True)
    myILGenerator = myMethod.GetILGenerator(256)
    ' The generator is set after the steps are collected and before GenerateAllIL writes them.
    ' The final conversion step turns the natural result type into the method's return type; for
    ' example, an Int64 or a Boolean result becomes SalDecimal. skipVisibility is True on the
    ' dynamic method so the IL may reach non-public members, and the method is hosted in the
    ' context's module.
    EvalOp.ILGen = myILGenerator

    ' Create a return conversion step. - to get the higher level returned data type.
    evaluationSteps.Add(New EvalOpDataConvert(dataTypeToReturn, methodRetType))
    'Generate our IL Code!
    EvalOp.GenerateAllIL(evaluationSteps)
    'Finished generating our code - return
    myILGenerator.Emit(OpCodes.Ret)

    'Create delegate (return function) to pick the method up.

    Select Case evalBaseType
      Case EVAL_Number
        ' CreateDelegate requires each delegate's signature to match the dynamic method exactly:
        ' parameters (IVariableLookup, IVarLookupWindow) and the return type chosen by
        ' TypeToReturnType. Any mismatch raises ArgumentException.
        Dim getNumDelegate As GetNumValDelegate = CType(myMethod.CreateDelegate(GetType(GetNumValDelegate)), GetNumValDelegate)
        nReturn = getNumDelegate(strContext.CodeContext, strContext.hWndItem)
        Return evalBaseType
      Case EVAL_Date
        Dim getDateDelegate As GetDateValDelegate = CType(myMethod.CreateDelegate(GetType(GetDateValDelegate)), GetDateValDelegate)
        dtReturn = getDateDelegate(strContext.CodeContext, strContext.hWndItem)
        Return evalBaseType
      Case EVAL_String
        Dim getStrDelegate As GetStrValDelegate = CType(myMethod.CreateDelegate(GetType(GetStrValDelegate)), GetStrValDelegate)
        strReturn = getStrDelegate(strContext.CodeContext, strContext.hWndItem)
        Return evalBaseType
      Case EVAL_Handle
        Dim getHandleDelegate As GetHandleValDelegate = CType(myMethod.CreateDelegate(GetType(GetHandleValDelegate)), GetHandleValDelegate)
        hWndReturn = getHandleDelegate(strContext.CodeContext, strContext.hWndItem)
        Return evalBaseType
      Case 0

        Dim getValueDel As GetObjectValDelegate = CType(myMethod.CreateDelegate(GetType(GetObjectValDelegate)), GetObjectValDelegate)
        Dim retValue As Object = getValueDel(strContext.CodeContext, strContext.hWndItem)
        If retValue Is Nothing Then Return 0

        ' try again to see if we have a more specific cast.
        methodRetType = TypeToReturnType(retValue.GetType, evalBaseType)
        Select Case evalBaseType
          Case EVAL_Number
            ' A late-bound number of any mapped type is converted to SalDecimal here.
            nReturn = SalNumber.ToSalDecimal(retValue)
            Return evalBaseType
          Case EVAL_Date
            dtReturn = New SalDate(retValue)
            Return evalBaseType
          Case EVAL_String
            strReturn = CType(retValue, String)
            Return evalBaseType
          Case EVAL_Handle
            hWndReturn = CType(retValue, IVarLookupWindow)
            Return evalBaseType
          Case Else
            Throw New SalEvaluatorException("Illegal value returned from TypeToReturnType.")
        End Select
    End Select

    Return evalBaseType
  End Function

  Private Shared Sub DebugDumpIL(ByVal oExpression As SalExpression, ByVal strContext As SalContext)
    Dim evaluationSteps As New List(Of EvalOp)
    Dim dataTypeToReturn As Type = Nothing
    Dim myMethod As MethodBuilder
    Dim myILGenerator As ILGenerator
    Dim evalBaseType As Int64

    ' The counter keeps assembly names unique per call: il_eval_dump_1, il_eval_dump_2, and so
    ' on.
    evalSetDumpCtr += 1

    Dim dumpAssemblyName As AssemblyName = New AssemblyName("il_eval_dump_" & evalSetDumpCtr)
    ' RunAndSave assemblies cannot be unloaded, so each call adds one to the AppDomain for its
    ' lifetime.
    Dim myAssembly As AssemblyBuilder = AppDomain.CurrentDomain.DefineDynamicAssembly(dumpAssemblyName, AssemblyBuilderAccess.RunAndSave)
    Dim myModuleBuilder As ModuleBuilder = myAssembly.DefineDynamicModule(dumpAssemblyName.Name, dumpAssemblyName.Name & ".dll")
    Dim myTypeBuilder As TypeBuilder = myModuleBuilder.DefineType("EvalExprClass", TypeAttributes.Public)

    'Create dynamic method for evaluation
    myMethod = myTypeBuilder.DefineMethod("CompAndEvalMethod", MethodAttributes.Public Or MethodAttributes.Static, Nothing, New Type() {GetType(IVariableLookup), GetType(IVarLookupWindow)})
    ' EvalOp.ILGen now points at this builder's generator; other builders set it again before
    ' they emit.
    myILGenerator = myMethod.GetILGenerator()
    EvalOp.ILGen = myILGenerator

    evaluationSteps.Clear()
    'Generate the evaluation steps
    Evaluate(oExpression, strContext, True, evaluationSteps, dataTypeToReturn, Nothing)
    ' Get return type - numeric, string, etc.
    Dim methodRetType = TypeToReturnType(dataTypeToReturn, evalBaseType)

    ' Create a return conversion step. - to get the higher level returned data type.
    evaluationSteps.Add(New EvalOpDataConvert(dataTypeToReturn, methodRetType))
    'Generate our IL Code!
    EvalOp.GenerateAllIL(evaluationSteps)
    'Finished generating our code - return
    myILGenerator.Emit(OpCodes.Ret)

    myTypeBuilder.CreateType()
    ' Written as il_eval_dump_N.dll to the current directory.
    myAssembly.Save(dumpAssemblyName.Name & ".dll")
  End Sub
  Private Shared Function TypeToReturnType(ByVal inType As Type, ByRef evalReturnType As Int64) As System.Type
    ' Example: Int64, SalLong, Decimal, SalDecimal and Boolean all map to EVAL_Number and return
    ' SalDecimal.
    If inType Is GetType(Int64) OrElse inType Is GetType(SalLong) OrElse inType Is GetType(Decimal) OrElse inType Is GetType(SalDecimal) OrElse inType Is GetType(Boolean) Then
      evalReturnType = EVAL_Number
      Return GetType(SalDecimal)
    ElseIf inType Is GetType(SalDate) OrElse inType Is GetType(DateTime) Then
      evalReturnType = EVAL_Date
      Return GetType(SalDate)
    ElseIf inType Is GetType(String) Then
      evalReturnType = EVAL_String
      Return GetType(String)
    ElseIf inType Is GetType(IVarLookupWindow) OrElse IsSubclassOf(inType, GetType(IVarLookupWindow), False) Then
      evalReturnType = EVAL_Handle
      Return GetType(IVarLookupWindow)
    ElseIf inType Is GetType(Object) Then
      ' Object defers the choice to run time with code 0. Any other type returns Nothing with
      ' code 0.
      evalReturnType = 0
      Return GetType(Object)
    Else
      evalReturnType = 0
      Return Nothing
    End If

  End Function

  Private Shared Function CompileAndEvaluateIf(ByVal evalExpression As SalExpression, ByRef nError As SalDecimal, ByRef bReturn As SalDecimal, _
                                              ByVal bInhibitErrors As Boolean, ByVal strContext As SalContext) As Int64
    Dim retResult As Boolean
    Dim returnDecimal As SalDecimal

    Dim retDateTmp As SalDate
    Dim retStringTmp As String = String.Empty
    Dim retHandleTmp As IVarLookupWindow = Nothing


    ' The condition is evaluated as a normal expression and then reduced to true or false
    ' according to the kind of its result.
    Dim retType As Int64 = CompileAndEvaluateExpression(evalExpression, nError, returnDecimal, retStringTmp, retDateTmp, _
                                                        retHandleTmp, bInhibitErrors, strContext)

    Select Case retType
      Case EVAL_Number
        ' A number is true when nonzero, as decided by SalNumber.ToBool.
        retResult = SalNumber.ToBool(returnDecimal)
      Case EVAL_Date
        ' A date is true unless it is null.
        retResult = Not retDateTmp.IsNull
      ' A string is false when it is Nothing or empty.
      Case EVAL_String
        'Simply go with whether or not the returned string is empty
        If retStringTmp Is Nothing OrElse retStringTmp = String.Empty Then
          retResult = False
        Else
          retResult = True
        End If
      Case EVAL_Handle
        ' A handle is true unless it is Nothing.
        retResult = Not retHandleTmp Is Nothing
      Case 0 'Returned Null
        Return 0
    End Select

    ' bReturn carries the truth value as a number; the return code only says that an If was
    ' evaluated.
    bReturn = SalNumber.ToSalDecimal(retResult)

    Return EVAL_If
  End Function

  Private Shared Function CompileAndEvaluateSet(ByVal evalExpression As SalExpression, _
                                                ByRef nError As SalDecimal, _
                                                ByVal bInhibitErrors As Boolean, _
                                                ByVal strContext As SalContext) As Int64
    Dim setExpr As SalExpressionOp = TryCast(evalExpression, SalExpressionOp)

    ' Only a top-level "=" is accepted. Anything else returns 0 with nError 2, since Exit
    ' Function returns the default Int64 value.
    If setExpr Is Nothing OrElse setExpr.OpType <> OperatorType.OpEquals Then
      nError = 2
      If Not bInhibitErrors Then
        ShowEvalError("Set statement not properly formed.")
      End If
      Exit Function
    End If

    Dim setOperand1AsRef As SalReference = TryCast(setExpr.Operand1, SalReference)
    If setOperand1AsRef Is Nothing Then
      nError = 3
      If Not bInhibitErrors Then
        ShowEvalError("Only a reference to a variable can be set.")
      End If
      Exit Function
    End If

    ' We need to parse the a sub-reference setOperand1 to have its value put in myarray[?] or mystring$
    ' the sub-reference parsing could take 1 or 2 eval ops in the Left hand expression to  prepare us for access (for simple arrays it might be 1)

    'get the setDataType via LookupAnyRef (which takes a reference as an argument)
    ' The final EvalOp after LookupAnyRef should either be the SETLATE or SETLATEARREF EvalOps
    ' The set statement in LookupAnyRef can use the internal IL generator to modify local variables as required

    Dim lookupEvalSteps As New List(Of EvalOp)
    Dim rEvalSteps As New List(Of EvalOp)
    Dim setDataType As Type = Nothing
    Dim rdataType As Type = Nothing

    Dim rModule As System.Reflection.Module = strContext.cxtModule
    Dim setILGenerator As ILGenerator
    ' The method returns nothing; a Set produces no value, only its effect on the target.
    Dim setMethod As DynamicMethod = New DynamicMethod("CompAndEvalMethod", Nothing, New Type() {GetType(IVariableLookup), GetType(IVarLookupWindow)}, rModule, True)

    setILGenerator = setMethod.GetILGenerator(256)
    EvalOp.ILGen = setILGenerator

    ' The target is resolved before anything else because its type decides two things: the local
    ' declared next and the type the right-hand side is converted to. VarPosition 0 selects the
    ' set path. A setDataType of Nothing leaves the target's own type in setDataType.
    LookupAnyRef(setOperand1AsRef, strContext, True, lookupEvalSteps, setDataType, 0, Nothing)
    ' This is the first local declared on this generator, so it is local 0, the slot Stloc_0
    ' fills below. Declaring any other local before it would move the value to a different slot.
    setILGenerator.DeclareLocal(setDataType)
    ' The right-hand side is evaluated with the target's type as its set type, so literals and
    ' constants come out already in that type. rdataType reports the type actually produced.
    Evaluate(setExpr.Operand2, strContext, True, rEvalSteps, rdataType, setDataType)
    ' The order of emission matters. The right-hand side's IL runs and its result is stored in
    ' local 0 before any of the target's IL. The value is therefore already in place when the
    ' set steps run.
    EvalOp.GenerateAllIL(rEvalSteps)
    setILGenerator.Emit(OpCodes.Stloc_0)

    ' Only the last lookup step is patched. When the target resolved to a late-bound set
    ' (EvalOpSetLate or EvalOpSetLateArrayEle), that step was built with a set type of Nothing
    ' because the lookup above passed Nothing. Here it gets the type the right-hand side
    ' actually produced. Any other kind of set step keeps the type fixed during the lookup.
    Dim lastItem As EvalOp = lookupEvalSteps(lookupEvalSteps.Count - 1)
    If TypeOf (lastItem) Is EvalOpSetLate Then
      CType(lastItem, EvalOpSetLate).SetDataType = rdataType
    ElseIf TypeOf (lastItem) Is EvalOpSetLateArrayEle Then
      CType(lastItem, EvalOpSetLateArrayEle).SetDataType = rdataType
    End If
    EvalOp.GenerateAllIL(lookupEvalSteps)

    setILGenerator.Emit(OpCodes.Ret)

    ' This is a static dynamic method, so the target is Nothing.
    setMethod.Invoke(Nothing, New Object() {strContext.CodeContext, strContext.hWndItem})

    Return EVAL_Set

  End Function
  ''' <summary>
  ''' Given a context, return its module.  
  ''' </summary>
  ''' <param name="inContext">Context of which to find the module</param>
  ''' <returns>Returns the reflection module of the given context or NOTHING if it is either null or of an unknown context type.</returns>
  ''' <remarks>The inContext can hold either a CodeContext or a hWndContext.  It typically contains one or the other.  This method will search both for the module.</remarks>
  Public Shared Function GetModuleFromContext(ByVal inContext As SalContext) As System.Reflection.Module
    ' The code context wins; hWndItem is used only when there is no code context. A Nothing
    ' argument throws NullReferenceException.
    If Not inContext.CodeContext Is Nothing Then
      Return inContext.CodeContext.GetType.Module
    ElseIf Not inContext.hWndItem Is Nothing Then
      Return inContext.hWndItem.GetType.Module
    Else
      Return Nothing
    End If
  End Function
  Public Shared Function GetFunctionScopeParent(ByVal currCtx As IVariableLookup) As IVariableLookup
    ' Any context that is not a function context gives Nothing.
    If TypeOf (currCtx) Is SalFunctionContext Then
      Return CType(currCtx, SalFunctionContext).GetHost()
    Else
      Return Nothing
    End If
  End Function
  ''' <summary>
  ''' given a variable lookup context, return its parent window.
  ''' </summary>
  ''' <param name="currContext">The current variable looking up the parent of.</param>
  ''' <returns>Return the parent of the current context.</returns>
  ''' <remarks>Used when getting a field in the current context and its location is missing from the data dictionary.</remarks>
  Public Shared Function GethWndForm(ByVal currContext As IVariableLookup) As IVarLookupParent
    ' Only window contexts have a form; any other context gives Nothing.
    If currContext Is Nothing OrElse Not TypeOf (currContext) Is IVarLookupWindow Then
      Return Nothing
    End If

    Dim hWnd As Object
    If TypeOf (currContext) Is SalFunctionContext Then
      ' A function context must have a window host; otherwise the recursion returns Nothing.
      Return GethWndForm(CType(currContext, SalFunctionContext).GetHost())
    ElseIf TypeOf (currContext) Is IVarLookupParent Then
      Return CType(currContext, IVarLookupParent)
    ElseIf TypeOf (currContext) Is IVarLookupColumn Then
      Return GetParentGrid(CType(currContext, IVarLookupColumn))
    ElseIf TypeOf (currContext) Is IVarLookupControl Then
      Return GetTopLevel(CType(currContext, IVarLookupControl))
    ElseIf TypeOf (currContext) Is IVariableLookup Then
      'Use thisWindow object if available
      hWnd = currContext.LateGet("SAL$myRoot")
      ' For other window contexts the fallback is a late-bound SAL$myRoot member, accepted only
      ' if it is a parent.
      If Not hWnd Is Nothing AndAlso TypeOf (hWnd) Is IVarLookupParent Then
        Return CType(hWnd, IVarLookupParent)
      End If
    End If
    Return Nothing
  End Function

  ''' <summary>
  ''' Given an item, get its grid's parent
  ''' </summary>
  ''' <param name="column">The grid column item whose parent to find.</param>
  ''' <returns>Returns the grid's parent or NOTHING if the item is not found or has no grid.</returns>
  ''' <remarks>Used when looking for variables in the CodeContext's grid and from the CodeContext it cannot be located in the Data Dictionary.</remarks>
  Public Shared Function GetParentGrid(ByVal column As IVarLookupColumn) As IVarLookupParent
    Return column.GetParentGrid()
  End Function

  ''' <summary>
  ''' Given a control (usefuly within a datawindow), try to find the class of the parent window.
  ''' </summary>
  ''' <param name="control">The control for which to find the parent window class</param>
  ''' <returns>Returns the parent window class or NOTHING if not found.</returns>
  ''' <remarks>This method goes up the chain of parents until it finds one that is a window or NOTHING if the class is not within a window.</remarks>
  Public Shared Function GetTopLevel(ByVal control As IVarLookupControl) As IVarLookupTopLevel
    ' This walks up while the parents are controls and stops at the first top-level parent, even
    ' one that is also a control. If the immediate parent is not a control, it is returned only
    ' when it is top-level. A chain that ends in Nothing, or in a non-control that is not
    ' top-level, gives Nothing.
    Dim myParent As IVarLookupParent = control.GetParent

    If Not myParent Is Nothing AndAlso TypeOf (myParent) Is IVarLookupControl Then

      Do While Not TypeOf (myParent) Is IVarLookupTopLevel
        If TypeOf (myParent) Is IVarLookupControl Then
          myParent = CType(myParent, IVarLookupControl).GetParent
        Else
          Return TryCast(myParent, IVarLookupTopLevel)
        End If
        If myParent Is Nothing Then Return Nothing
      Loop
    End If
    Return TryCast(myParent, IVarLookupTopLevel)
  End Function

  ''' <summary>
  ''' Given a currContext, return the MDI object of its parent.  Return NOTHING if the MDI does not exist.
  ''' </summary>
  ''' <param name="currContext">The variable lookup context for which to find the MDI.</param>
  ''' <returns>Returns the MDI object or NOTHING if not found.</returns>
  ''' <remarks>First checks if the context is a window.  If not, it returns nothing.
  ''' It checks if the window context is itself an MDI.  Otherwise it uses the  GetParentMDI method to find the MDI.</remarks>
  Public Shared Function GethWndMDI(ByVal currContext As IVariableLookup) As IVarLookupMDI
    Dim myMDIContext As IVarLookupMDI
    Dim myWinContext As IVarLookupParent
    Dim myControlContext As IVarLookupControl

    ' Contexts that are not windows have no MDI.
    If currContext Is Nothing Or Not TypeOf (currContext) Is IVarLookupWindow Then
      Return Nothing
    End If

    myMDIContext = TryCast(currContext, IVarLookupMDI)
    If Not myMDIContext Is Nothing Then
      Return myMDIContext
    End If

    myControlContext = TryCast(currContext, IVarLookupControl)
    ' A control asks its immediate parent for the MDI; it does not climb to the top level.
    If Not myControlContext Is Nothing Then
      myWinContext = myControlContext.GetParent
    Else
      myWinContext = TryCast(currContext, IVarLookupParent)
    End If
    If myWinContext Is Nothing Then
      Return Nothing
    End If

    Return myWinContext.GetMDI()
  End Function


  ''' <summary>
  ''' Given a variable of reference type, start at the current context and look up the
  ''' reference variable specified by salRef.
  ''' </summary>
  ''' <param name="salRef">Variable reference as a SalReferenceSimple</param>
  ''' <param name="qualifierDataType">If there is a qualifier we will know the type of qualifying variable at compile time. i.e
  ''' class/class2 MyVar it will be class2 at compile, unless there is a cast(), then it is unkown.</param>
  ''' <param name="UseValue">Use the value of the found reference.</param>
  ''' <param name="currContext">The context where the reference occured.</param>
  ''' <param name="evaluationSteps">List of steps to evaluate the reference.</param>
  ''' <param name="dataType">Return data type of this reference.</param>
  ''' <param name="VarPosition">Nullable short provide to indicate set or get operation.</param>
  ''' <param name="setDataType">the data type this.</param>
  ''' <remarks>The variable is an ultimate value, and thus can be modified directly.
  '''</remarks>
  <ReflectionPermissionAttribute(SecurityAction.Demand, _
   Flags:=ReflectionPermissionFlag.TypeInformation Or ReflectionPermissionFlag.MemberAccess Or ReflectionPermissionFlag.ReflectionEmit Or ReflectionPermissionFlag.RestrictedMemberAccess)> _
  Private Shared Sub LookupRefUltimate(ByVal salRef As SalReference, ByVal qualifierDataType As System.Type, ByVal currContext As SalContext, ByVal evaluationSteps As List(Of EvalOp), ByVal inEvalState As EvalState, ByVal UseValue As [Boolean], ByRef dataType As Type, ByVal VarPosition As Int16?, ByVal setDataType As System.Type, ByVal baseClassType As System.Type)
    If salRef Is Nothing Then
      Throw New SalEvaluatorException("LookupRefUltimate was passed a null SalReference to evaluate.")
    End If
    Dim simpleRef As SalReferenceSimple = TryCast(salRef, SalReferenceSimple)
    ' The last part of a reference must be a name; a parenthesized last part is rejected.
    If simpleRef Is Nothing Then Throw New SalEvaluatorException("The rightmost part of an expression cannot be in parenthesis.")
    Select Case inEvalState
      Case EvalState.StaticOnly
        LookupRefUltimateHasStaticContext(simpleRef, qualifierDataType, UseValue, currContext, evaluationSteps, dataType, VarPosition, setDataType, baseClassType)
      Case EvalState.RefOnly
        LookupRefUltimateHasRef(simpleRef, UseValue, evaluationSteps, dataType, VarPosition, setDataType, currContext)
      Case EvalState.Full
        LookupRefHasUltimateFullContext(simpleRef, qualifierDataType, UseValue, currContext, evaluationSteps, dataType, VarPosition, setDataType, baseClassType)
    End Select
  End Sub

  ''' <summary>
  ''' Lookup the variable reference up with a reference.
  ''' </summary>
  ''' <param name="salRef">Left portion of SalReferenceComplex as reference is base type Object thus
  ''' there is no need to look down through the left hand side.</param>
  ''' <param name="UseValue">use value of the reference.</param>
  ''' <param name="evaluationSteps">Steps to evaluate this VarLookup.</param>
  ''' <param name="dataType">Data Type provided by reference.</param>
  ''' <param name="VarPosition">Nullable short provide to indicate set or get operation.</param>
  ''' <param name="setDataType">the data type this.</param>
  Private Shared Sub LookupRefUltimateHasRef(ByVal salRef As SalReferenceSimple, _
                                             ByVal UseValue As Boolean, _
                                             ByRef evaluationSteps As List(Of EvalOp), _
                                             ByRef dataType As Type, _
                                             ByVal VarPosition As Int16?, _
                                             ByVal setDataType As System.Type, _
                                             ByVal generalContext As SalContext)
    ' This is late-bound by name. UseValue is always passed as True, and the result is typed
    ' Object.
    If VarPosition.HasValue Then
      GetEvalOpSetLateField(salRef, generalContext, True, evaluationSteps, VarPosition, setDataType)
    Else
      GetEvalOpLoadLateField(salRef, generalContext, True, evaluationSteps, setDataType)
    End If
    dataType = GetType(Object)
  End Sub
  ''' <summary>
  ''' Try line the variable reference up with a full context, either a class or window object.
  ''' </summary>
  ''' <param name="salRef">Actual reference item to look up in SalReferenceSimple format.</param>
  ''' <param name="currContextType">The Type of context the call could look up</param>
  ''' <param name="UseValue">Use the value not reference, special literal handling</param>
  ''' <param name="generalContext">Holds the current context and hWndItem object.</param>
  ''' <param name="evaluationSteps">Will add the NETEvalOp evaluation steps to the list here.</param>
  ''' <param name="dataType">The returned type of the evaluation.</param>
  ''' <param name="VarPosition">If the LookupRef is a SET operation a VarPosition has a value.</param>
  ''' <param name="setDataType">the data type this is to be set with.</param>
  ''' <remarks>Three lookups are needed, first find the Context Object, then add the loading of
  ''' that object onto the evalSteps and then add the the lookup of this object. Note these three
  ''' lookups have no vaiation to GetData or Set item Item = xxx. Must variables must use an
  ''' iLoader and be reference types so they can be set later even when wrapped in structures.
  ''' There are two forms of Getdata and Set data for class variables, the only difference at this
  ''' level is that the Set class entry point puts a value type (not the reference) on top of the
  ''' IL stack when called.</remarks>
  Private Shared Sub LookupRefHasUltimateFullContext(ByVal salRef As SalReferenceSimple, ByVal currContextType As System.Type, _
                                    ByVal UseValue As [Boolean], ByVal generalContext As SalContext, _
                                    ByRef evaluationSteps As List(Of EvalOp), _
                                    ByRef dataType As Type, _
                                    ByVal VarPosition As Int16?, _
                                    ByVal setDataType As System.Type, _
                                    ByVal baseClassType As System.Type)
    Dim staticFound As Boolean
    Dim myMemInfo As MemberInfo = Nothing
    Dim isStaticElement As Boolean
    ' A base class recorded by an earlier qualifier narrows the lookup to that base.
    If Not baseClassType Is Nothing Then
      staticFound = DataDict.LookupVariable(currContextType, salRef.Name, myMemInfo, dataType, isStaticElement, baseClassType, Nothing)
    Else
      staticFound = DataDict.LookupVariable(currContextType, salRef.Name, myMemInfo, dataType, isStaticElement)
    End If
    If staticFound Then
      ' The left part of the reference left an instance on the stack. A static field does not
      ' use that instance, so it is popped before the field step.
      If IsMemberStatic(myMemInfo) Then
        '' pop off the object context that we put on the stack above
        evaluationSteps.Add(New EvalOpPop)
      End If
      If VarPosition.HasValue Then
        GetEvalOpSetField(salRef, myMemInfo, generalContext, UseValue, evaluationSteps, dataType, VarPosition, setDataType)
      Else
        GetEvalOpLoadField(salRef, myMemInfo, generalContext, UseValue, evaluationSteps, dataType, setDataType)
      End If
    Else
      Throw New SalEvaluatorException("Unable to find referenced object, (" & salRef.Name & "), in the scope given.")
    End If
  End Sub

  ''' <summary>
  ''' Looks up a variable reference up with a current type, but assumes the window context is parent, not a full context.
  ''' </summary>
  ''' <param name="salRef">Actual reference item to look up in SalReferenceSimple format.</param>
  ''' <param name="currContextType">Type of context to look up.</param>
  ''' <param name="UseValue">Use the value of the Item, not a reference.</param>
  ''' <param name="generalContext">Context to retrieve the lookup</param>
  ''' <param name="evaluationSteps">Will add the NETEvalOp evaluation steps to the list here.</param>
  ''' <param name="dataType">This will be populated with the type of the item to lookup.</param>
  ''' <param name="VarPosition">If a set operation, then this is set to the position in the calling stack of the variable to set.</param>
  ''' <param name="setDataType">The data type to which to return.</param>
  ''' <param name="baseClassType">The base class type passed on to the full context lookup.</param>
  Private Shared Sub LookupRefUltimateHasStaticContext(ByVal salRef As SalReferenceSimple, _
                                                    ByVal currContextType As System.Type, _
                                                    ByVal UseValue As [Boolean], _
                                                    ByVal generalContext As SalContext, _
                                                    ByRef evaluationSteps As List(Of EvalOp), _
                                                    ByRef dataType As Type, _
                                                    ByVal VarPosition As Int16?, _
                                                    ByVal setDataType As System.Type, _
                                                    ByVal baseClassType As System.Type)
    Dim staticFound As Boolean
    Dim myMemInfo As MemberInfo = Nothing
    Dim isStaticElement As Boolean
    Dim onInheritance As Boolean

    staticFound = DataDict.LookupVariable(currContextType, salRef.Name, myMemInfo, dataType, isStaticElement)
    If staticFound Then
      ' This code looks to see if the object has a context where the Reference is needed and is static. (Reference does not provide the full info)
      If Not isStaticElement Then
        'Possible context for the reference available.
        Dim currGeneralContextType As Type = generalContext.CodeContext.GetType()
        ' An instance member after a class qualifier is allowed when the running context is that
        ' class, derives from it or delegates to it, or when the member's type is a control. The
        ' current context then serves as the instance.
        If currGeneralContextType Is currContextType OrElse IsSubclassOf(currGeneralContextType, currContextType, onInheritance) OrElse dataType.GetInterface("IVarLookupControl") IsNot Nothing Then
          'Context type and current call context are the same, look up the ref Type Reference againts this space
          Dim lookupType As Type
          ' onInheritance is the delegation flag set by IsSubclassOf. It is True only when the
          ' relation is by delegation, and in that case the running type is used for the lookup.
          If onInheritance Then
            lookupType = currGeneralContextType
          Else
            lookupType = currContextType
          End If

          'Current Context is the Correct Class
          Dim currLoadContextEvalOp As New EvalOpLoadContext(lookupType, EvalContextType.ChildWindowObj)
          evaluationSteps.Add(currLoadContextEvalOp)

          LookupRefHasUltimateFullContext(salRef, lookupType, UseValue, generalContext, evaluationSteps, dataType, VarPosition, setDataType, baseClassType)
        Else
          Throw New SalEvaluatorException("With a Class Qualifer expect a class variable.", Nothing)
        End If
      Else
        ' A static member needs no instance, so the field step is emitted directly.
        If VarPosition.HasValue Then
          GetEvalOpSetField(salRef, myMemInfo, generalContext, UseValue, evaluationSteps, dataType, VarPosition, setDataType)
        Else
          GetEvalOpLoadField(salRef, myMemInfo, generalContext, UseValue, evaluationSteps, dataType, setDataType)
        End If
      End If

    Else
      Throw New SalEvaluatorException("Unable to find the item: " & salRef.Name &
                                                    " in the current context.", Nothing)
    End If
  End Sub

  Public Shared Function LookupSystemVar(ByVal salRef As SalReferenceSimple, ByVal currContext As SalContext, _
                                          ByVal UseValue As [Boolean], ByRef evaluationSteps As List(Of EvalOp), _
                                          ByRef dataType As Type, ByVal VarPosition As Int16?, ByVal setDataType As System.Type) As Boolean
    If salRef Is Nothing Then
      Throw New SalEvaluatorException("The first argument of LookupSystemVar() cannot be null/Nothing.")
    End If

    ' Returns True when the name is a system variable or constant and its steps were added.
    ' False sends the caller on to the scope search.
    Select Case salRef.Name
      Case "MyValue"

        If currContext Is Nothing OrElse currContext.CodeContext Is Nothing Then
          Throw New SalEvaluatorException("LookupSystemVar - Attempting to evaluate MyValue, but no context.")
        End If
        Dim currContextCodeType As Type = currContext.CodeContext.GetType
        Dim isByD As Boolean
        ' MyValue needs a context that implements IVarLookupFieldValue. Its data type comes from
        ' which field interface the context implements.
        If Not IsSubclassOf(currContextCodeType, GetType(IVarLookupFieldValue), isByD) Then
          Throw New SalEvaluatorException("LookupSystemVar - Attempting to evaluate MyValue, but the type of context does not have a value.")
        End If
        dataType = GetDataTypeOfMyValue(currContext.CodeContext)
        evaluationSteps.Add(New EvalOpLoadContext(currContextCodeType, EvalContextType.ChildWindowObj))
        ' MyValue is the only system variable here that can be set.
        If VarPosition.HasValue Then
          evaluationSteps.Add(New EvalOpSetMyValue(setDataType, dataType, VarPosition.Value))
        Else
          evaluationSteps.Add(New EvalOpLoadMyValue(setDataType, dataType))
        End If
        Return True
      Case "this", "Me"
        If VarPosition.HasValue Then
          Throw New SalEvaluatorException("The system variables,this and Me cannot have it's value set.")
        End If
        If currContext Is Nothing Then
          Throw New SalEvaluatorException("LookupSystemVar - Attempting to evaluate this or Me, but no context.")
        End If
        dataType = currContext.CodeContext.GetType
        ' this and Me load the code context itself.
        evaluationSteps.Add(New EvalOpLoadContext(dataType, EvalContextType.ParentWindowObj))
        Return True
      Case "hWndForm"
        If VarPosition.HasValue Then
          Throw New SalEvaluatorException("The system variable hWndForm cannot have it's value set.")
        End If
        ' hWndForm is derived from hWndItem, not from the code context.
        Dim currParentData As IVarLookupParent = GethWndForm(currContext.hWndItem)
        If Not currParentData Is Nothing Then
          dataType = currParentData.GetType
        Else
          Throw New SalEvaluatorException("LookupSystemVar - Attempting to evaluate hWndForm, but unable to find a parent context.")
        End If
        evaluationSteps.Add(New EvalOpLoadContext(dataType, EvalContextType.ParentWindowObj, True))
        Return True
      Case "hWndItem"
        If VarPosition.HasValue Then
          Throw New SalEvaluatorException("The system variable hWndItem cannot have it's value set.")
        End If
        If currContext Is Nothing OrElse Not TypeOf (currContext.hWndItem) Is IVarLookupWindow Then
          Throw New SalEvaluatorException("LookupSystemVar - Attempting to evaluate hWndItem, but no context.")
        End If
        dataType = currContext.hWndItem.GetType
        evaluationSteps.Add(New EvalOpLoadContext(dataType, EvalContextType.ChildWindowObj, True))
        Return True
      Case "hWndMDI"
        If VarPosition.HasValue Then
          Throw New SalEvaluatorException("The system variable hWndMDI cannot have it's value set.")
        End If
        Dim currMDIData As IVarLookupMDI = GethWndMDI(currContext.hWndItem)
        If currMDIData Is Nothing Then
          Throw New SalEvaluatorException("LookupSystemVar - Attempting to evaluate hWndMDI, but unable to find a MDI context.")
        End If
        dataType = currMDIData.GetType
        evaluationSteps.Add(New EvalOpLoadContext(dataType, EvalContextType.MDI, True))
        Return True
      Case "TRUE", "FALSE"
        Dim retVal As Int64
        If VarPosition.HasValue Then
          Throw New SalEvaluatorException("System constants cannot have it's value set.")
        End If
        If setDataType Is Nothing Then
          dataType = GetType(Int64)
        Else
          dataType = setDataType
        End If
        ' TRUE is 1 and FALSE is 0, typed Int64 unless a set type is given.
        If salRef.Name = "TRUE" Then
          retVal = 1
        Else
          retVal = 0
        End If
        evaluationSteps.Add(New EvalOpLoadLiteralInt(retVal, setDataType))
        Return True
      Case "STRING_Null"
        If VarPosition.HasValue Then
          Throw New SalEvaluatorException("System constants cannot have it's value set.")
        End If
        If Not setDataType Is Nothing Then
          dataType = setDataType
        Else
          dataType = GetType(String)
        End If
        ' STRING_Null loads an empty string.
        evaluationSteps.Add(New EvalOpLoadLiteralString(String.Empty, setDataType))
        Return True
      Case "hWndNULL"
        If VarPosition.HasValue Then
          Throw New SalEvaluatorException("hWndNULL cannot have it's value set.")
        End If
        dataType = GetType(Object)
        ' hWndNULL loads a null reference typed Object.
        evaluationSteps.Add(New EvalOpLoadNull)
        Return True
      Case "NUMBER_Null"
        If VarPosition.HasValue Then
          Throw New SalEvaluatorException("System constants cannot have it's value set.")
        End If
        If Not setDataType Is Nothing Then
          dataType = setDataType
        Else
          dataType = GetType(SalDecimal)
        End If
        evaluationSteps.Add(New EvalOpLoadNumberNull(setDataType))
        Return True
      Case "lParam", "wParam"
        ' Check for hWin.lParam or hWin.wParam
        dataType = GetType(Object)
        ' lParam and wParam are read late-bound by name from the code context, as Object.
        evaluationSteps.Add(New EvalOpLoadContext(GetType(IVariableLookup), EvalContextType.ChildWindowObj))
        evaluationSteps.Add(New EvalOpLoadLate(salRef.Name, dataType))
        Return True
      Case Else
        Dim foundConstant As Int64
        ' Any other name is tried as a named constant. Constants are Int64 and cannot be set.
        If _salConstants.Lookup(salRef.Name, foundConstant) Then
          If VarPosition.HasValue Then
            Throw New SalEvaluatorException("System Constants cannot have their value set.")
          End If
          If Not setDataType Is Nothing Then
            dataType = setDataType
          Else
            dataType = GetType(Int64)
          End If
          evaluationSteps.Add(New EvalOpLoadLiteralInt(foundConstant, setDataType))
          Return True
        Else
          Return False
        End If
    End Select
  End Function

  ''' <summary>
  ''' Given a type, return the data type of the data.put.
  ''' </summary>
  ''' <param name="fieldDataType">Data Type</param>
  Private Shared Function GetDataTypeOfField(ByVal fieldDataType As Type) As Type
    ' The UseLookupInterface attribute takes priority over implemented interfaces, but only for
    ' its date, decimal and string interfaces. Any other attribute interface falls through to
    ' the checks below.
    Dim lookupToType As Object() = fieldDataType.GetCustomAttributes(GetType(UseLookupInterfaceAttribute), False)
    If Not lookupToType Is Nothing AndAlso lookupToType.Length > 0 Then
      Dim lookID As Type = CType(lookupToType(0), UseLookupInterfaceAttribute).LookupInterface

      If lookID.Equals(GetType(IVarLookupFieldDate)) Then Return GetType(SalDate)
      If lookID.Equals(GetType(IVarLookupFieldDecimal)) Then Return GetType(SalDecimal)
      If lookID.Equals(GetType(IVarLookupFieldString)) Then Return GetType(String)
    End If

    ' Order decides for types that implement several field interfaces: decimal, then long, date,
    ' boolean, binary and string.
    If Not fieldDataType.GetInterface("IVarLookupFieldDecimal") Is Nothing Then
      Return GetType(SalDecimal)
    ElseIf Not fieldDataType.GetInterface("IVarLookupFieldLong") Is Nothing Then
      Return GetType(SalLong)
    ElseIf Not fieldDataType.GetInterface("IVarLookupFieldDate") Is Nothing Then
      Return GetType(SalDate)
    ElseIf Not fieldDataType.GetInterface("IVarLookupFieldBoolean") Is Nothing Then
      Return GetType(Boolean)
    ElseIf Not fieldDataType.GetInterface("IVarLookupFieldBinary") Is Nothing Then
      Return GetType(Byte())
    ElseIf Not fieldDataType.GetInterface("IVarLookupFieldString") Is Nothing Then
      Return GetType(String)
    Else
      Throw New SalEvaluatorException("The current object is not a SalControl with a value.")
    End If
  End Function

  ''' <summary>
  ''' Given the type of MyValue value, return the data type of the DataValue.
  ''' </summary>
  ''' <param name="currContext">Data Type</param>
  Private Shared Function GetDataTypeOfMyValue(ByVal currContext As IVariableLookup) As Type

    ' Same order as GetDataTypeOfField, but tested on the instance and without the attribute
    ' override.
    If TypeOf (currContext) Is IVarLookupFieldDecimal Then
      Return GetType(SalDecimal)
    ElseIf TypeOf (currContext) Is IVarLookupFieldLong Then
      Return GetType(SalLong)
    ElseIf TypeOf (currContext) Is IVarLookupFieldDate Then
      Return GetType(SalDate)
    ElseIf TypeOf (currContext) Is IVarLookupFieldBoolean Then
      Return GetType(Boolean)
    ElseIf TypeOf (currContext) Is IVarLookupFieldBinary Then
      Return GetType(Byte())
    ElseIf TypeOf (currContext) Is IVarLookupFieldString Then
      Return GetType(String)
    Else
      Throw New SalEvaluatorException("MyValue is not valid for this object.")
    End If

  End Function


  Private Shared Sub GetEvalOpLoadField(ByVal salRef As SalReferenceSimple, ByVal memInfo As System.Reflection.MemberInfo, _
                                        ByVal currContext As SalContext, ByVal UseValue As Boolean, _
                                        ByRef evaluationSteps As List(Of EvalOp), _
                                        ByRef valueDataType As Type, _
                                        ByVal setDataType As Type)

    Dim noOfIndexes As Int32
    'Add in any array elements.
    If Not salRef.Indexes Is Nothing Then noOfIndexes = salRef.Indexes.Count
    If salRef.Indexes Is Nothing OrElse noOfIndexes = 0 Then
      Dim getValue As Boolean
      ' With UseValue, a control that has a value yields that value, and the reported type
      ' becomes the value's type; for example, a field implementing IVarLookupFieldString
      ' reports String. Without UseValue the control object itself is loaded.
      If Not valueDataType.GetInterface("IVarLookupFieldValue") Is Nothing AndAlso UseValue Then
        getValue = True
        valueDataType = GetDataTypeOfField(valueDataType)
      Else
        getValue = False
      End If
      evaluationSteps.Add(New EvalOpLoadField(memInfo, getValue, setDataType, valueDataType))
    ElseIf valueDataType.IsSubclassOf(GetType(SalBaseArray)) _
      Or valueDataType.IsArray Then
      ' Stack order: the array first, then each index, then the element step that consumes them
      ' all.
      evaluationSteps.Add(New EvalOpLoadArray(memInfo, False, Nothing, valueDataType, noOfIndexes))
      ' The indexer is chosen by rank; for example, two indexes look for Item(Integer, Integer).
      Dim indexedProp As PropertyInfo = GetArrayItemPropertyInfo(valueDataType, noOfIndexes)
      ' valueDataType is replaced by the element type, so the caller sees the element's type.
      valueDataType = GetArrayMemberType(valueDataType)
      LookupRefArrayIndexes(salRef.Indexes, currContext, True, evaluationSteps)
      evaluationSteps.Add(New EvalOpLoadArrayEle(indexedProp, setDataType, valueDataType, noOfIndexes))
    Else
      'arrays of this format not yet supported as SalEvaluator is targeted
      'towards Team Developer which does not support them.
      Throw New SalEvaluatorException("Arrays not derived from SalBaseArray are not yet supported by SalEvaluator.")
    End If
  End Sub

  Private Shared Sub GetEvalOpLoadLateField(ByVal salRef As SalReferenceSimple, ByVal currContext As SalContext, ByVal UseValue As Boolean, ByRef evaluationSteps As List(Of EvalOp), ByVal setDataType As Type)

    Dim noOfIndexes As Int32
    'Add in any array elements.
    If Not salRef.Indexes Is Nothing Then noOfIndexes = salRef.Indexes.Count
    ' Without indexes the member is read by name at run time.
    If salRef.Indexes Is Nothing OrElse noOfIndexes = 0 Then
      evaluationSteps.Add(New EvalOpLoadLate(salRef.Name, setDataType))
    Else
      'discard which object we have a refrences to put array on top of the stack which is a array
      'discard the array object here and add array indexs from stack back into the code? think this logic applies.
      evaluationSteps.Add(New EvalOpCastRef(GetType(IVariableLookup)))
      ' With indexes, the object on the stack is cast to IVariableLookup, the indexes follow,
      ' and the element is read by name.
      LookupRefArrayIndexes(salRef.Indexes, currContext, True, evaluationSteps)
      evaluationSteps.Add(New EvalOpLoadLateArrayEle(salRef.Name, setDataType, noOfIndexes))
    End If
  End Sub

  Private Shared Sub GetEvalOpSetField(ByVal salRef As SalReferenceSimple, ByVal memInfo As System.Reflection.MemberInfo, _
                                    ByVal currContext As SalContext, ByVal UseValue As Boolean, _
                                    ByRef evaluationSteps As List(Of EvalOp), _
                                    ByRef valueDataType As Type, _
                                    ByVal VarPosition As Int16?, _
                                    ByVal setDataType As Type)

    ' This is only called on the set path. VarPosition.Value throws InvalidOperationException
    ' when no position is given.
    Dim noOfIndexes As Integer
    'Add in any array elements.
    If Not salRef.Indexes Is Nothing Then noOfIndexes = salRef.Indexes.Count
    If salRef.Indexes Is Nothing OrElse noOfIndexes = 0 Then
      Dim setValue As Boolean
      If Not valueDataType.GetInterface("IVarLookupFieldValue") Is Nothing AndAlso UseValue Then
        setValue = True
        valueDataType = GetDataTypeOfField(valueDataType)
      Else
        setValue = False
      End If
      evaluationSteps.Add(New EvalOpSetField(memInfo, setValue, setDataType, valueDataType, VarPosition.Value))
    ElseIf valueDataType.IsSubclassOf(GetType(SalBaseArray)) _
      Or valueDataType.IsArray Then
      evaluationSteps.Add(New EvalOpLoadArray(memInfo, False, Nothing, valueDataType, noOfIndexes))
      Dim indexedProp As PropertyInfo = GetArrayItemPropertyInfo(valueDataType, noOfIndexes)
      valueDataType = GetArrayMemberType(valueDataType)
      LookupRefArrayIndexes(salRef.Indexes, currContext, True, evaluationSteps)
      evaluationSteps.Add(New EvalOpSetArrayEle(indexedProp, False, setDataType, valueDataType, VarPosition.Value, noOfIndexes))
    Else
      'arrays of this format not yet supported as SalEvaluator is targeted
      'towards Team Developer which does not support them.
      Throw New SalEvaluatorException("Arrays not derived from SalBaseArray are not yet supported by SalEvaluator.")
    End If
  End Sub

  Private Shared Function GetArrayMemberType(ByVal arrayType As Type) As Type
    Dim argTypes() As Type
    Dim tempType As Type = If(arrayType.IsGenericType, arrayType.GetGenericTypeDefinition, Nothing)
    ' Example: SalArray(Of SalDate) gives SalDate.
    If tempType Is GetType(SalArray(Of )) Or tempType Is GetType(SalNumericArray(Of )) Then
      argTypes = arrayType.GetGenericArguments
      If argTypes.GetLength(0) > 0 Then
        Return argTypes(0)
      Else
        Return Nothing
      End If
    ElseIf (arrayType.IsArray) Then
      Return arrayType.GetElementType
    Else
      ' Other SalBaseArray types report their member type themselves.
      Return SalBaseArray.MemberType(arrayType)
    End If
  End Function

  Private Shared Sub GetEvalOpSetLateField(ByVal salRef As SalReferenceSimple, ByVal currContext As SalContext, _
                                           ByVal UseValue As Boolean, ByRef evaluationSteps As List(Of EvalOp), _
                                           ByVal VarPosition As Int16?, _
                                           ByVal setDataType As Type)

    Dim noOfIndexes As Int32
    'Add in any array elements.
    If Not salRef.Indexes Is Nothing Then noOfIndexes = salRef.Indexes.Count

    If salRef.Indexes Is Nothing OrElse noOfIndexes = 0 Then
      evaluationSteps.Add(New EvalOpSetLate(salRef.Name, setDataType, VarPosition.Value))
    Else
      ' put this at the end of the stack, then add whatever needed to evaluate the indexes
      ' have will array object, then put the indexes on the stack for execution
      evaluationSteps.Add(New EvalOpCastRef(GetType(IVariableLookup)))

      LookupRefArrayIndexes(salRef.Indexes, currContext, True, evaluationSteps)
      evaluationSteps.Add(New EvalOpSetLateArrayEle(salRef.Name, setDataType, VarPosition.Value, noOfIndexes))
    End If
  End Sub

  Friend Shared Function GetArrayItemPropertyInfo(ByVal arrayDataType As Type, ByVal dimensions As Integer) As Reflection.PropertyInfo
    Return arrayDataType.GetProperty("Item", ArgList(dimensions))
  End Function

  Private Shared Function ArgList(ByVal dimensions As Integer) As System.Type()
    ' Ranks 1 to 5 map to cached type lists; 0 or more than 5 indexes throw.
    Select Case dimensions
      Case 1
        Return _argList1
      Case 2
        Return _argList2
      Case 3
        Return _argList3
      Case 4
        Return _argList4
      Case 5
        Return _argList5
      Case Else
        Throw New SalEvaluatorException("Only arrays of 5 dimensions or less are supported.")
    End Select
  End Function

  Private Shared Sub LookupRefArrayIndexes(ByVal salRefIndexes As List(Of SalExpression), _
                                                    ByVal currContext As SalContext, _
                                                    ByVal UseValue As [Boolean], _
                                                    ByRef evaluationSteps As List(Of EvalOp))
    Dim currIndexExp As SalExpression
    Dim currIndexExpType As Type = Nothing
    'Defaulting datatype to NUMBER for now
    For Each currIndexExp In salRefIndexes
      ' Each index is evaluated in full context and pushed from left to right.
      Evaluate(currIndexExp, currContext, True, evaluationSteps, currIndexExpType, Nothing)
      ' Indexes must be Integer, so other results get a conversion step. Example: a whole-number
      ' literal evaluates as Int64 and is converted.
      If Not currIndexExpType Is GetType(Integer) Then
        evaluationSteps.Add(New EvalOpToInt(currIndexExpType))
      End If
    Next
  End Sub

  ''' <summary>
  ''' Given the parsed salRef reference and the current context, determine how and if to look at the left portion
  ''' of the reference.
  ''' </summary>
  ''' <param name="salRef">Lookup reference.</param>
  ''' <param name="inContextType">The type of context on input to this lookup.  NULL if it is the System Object.</param>
  ''' <param name="outContextType">This is the context type of the leftPartEvalState ["this" or window].</param>
  ''' <param name="generalContext">The variable context and and handle window context where the lookup is occuring.</param>
  ''' <param name="evaluationSteps">The list of evaluationSteps to be added to.</param>
  ''' <param name="outEvalState">The state of the left hand side lookup evaluation steps:  How to treat the evalContext: 0 - IsNullRef - No context is set, do not treat any LookupRefLeft,
  ''' as an object or script based reference; 1 - full context (a null refernce to create a full context is OK) , 2 - partial context, ref is returned and no GetContext required, 3 - script based.</param>
  ''' <remarks>This is the starting place for when the reference is a complex reference of format: reference.reference.reference.... [op]....
  '''If the lookup is for a simple reference (not dotted.dotted) then this function reverts to the LookupRefNoContext.
  ''' For a complex reference look on the left hand side until one of following ocurrs:
  ''' 1) A lookup of an object type returns null.  In this case all the variables where established in the last lookup and
  ''' one can begin looking right and placing the valueline after the object context.  If there is no full context (previous lookup returned null),
  ''' the a class reference is found expect the function call in the lookup.
  ''' 2) The left hand most item can be a variable, window, "this". "me" or class.  Note this is the only place
  ''' a class variable can be lookup up with a dot.  After the first entry, class variables cannot
  ''' be qualified directly by the classname. - Note this also assumes that all dotted.dotted.... references
  ''' start either with this, me, a window, or a class.
  ''' 3) try to lookup the left hand most item as a variable.
  ''' </remarks>
  Private Shared Sub LookupRefLeft(ByVal salRef As SalReference, ByVal inContextType As Type, ByRef outContextType As Type, ByVal generalContext As SalContext, ByRef evaluationSteps As List(Of EvalOp), ByRef outEvalState As EvalState, ByRef baseClassContext As Type)
    If salRef Is Nothing Then
      Throw New SalEvaluatorException("Null SalReference passed to LookupRefLeft.")
    End If

    Dim salRefAsSimpReference As SalReferenceSimple = TryCast(salRef, SalReferenceSimple)
    ' Left parts nest. For a.b.c, whose left part is a.b, a is resolved by LookupRefNoContext
    ' and b by LookupRefRight against a's result.
    If Not salRefAsSimpReference Is Nothing Then  'For most calls this is the closest to the code.
      LookupRefNoContext(salRefAsSimpReference, inContextType, outContextType, generalContext, evaluationSteps, outEvalState, baseClassContext)
    Else
      Dim salRefAsComplexRef As SalReferenceComplex = TryCast(salRef, SalReferenceComplex)
      ' A reference that is neither simple nor complex adds no steps and leaves outEvalState at
      ' 0.
      If Not salRefAsComplexRef Is Nothing Then
        Dim leftMostClassContext As Type = Nothing
        Dim leftMostState As EvalState
        Dim leftMostBaseClass As Type = Nothing
        LookupRefLeft(salRefAsComplexRef.Left, inContextType, leftMostClassContext, generalContext, evaluationSteps, leftMostState, leftMostBaseClass)
        LookupRefRight(salRefAsComplexRef.Right, leftMostClassContext, outContextType, generalContext, evaluationSteps, leftMostState, outEvalState, leftMostBaseClass, baseClassContext)
      End If
    End If

  End Sub

  Private Shared Sub LookupRefRight(ByVal salRef As SalReference, ByVal currContextType As System.Type, ByRef outContextType As System.Type, ByVal generalContext As SalContext, ByRef evaluationSteps As System.Collections.Generic.List(Of EvalOp), ByVal inEvalState As EvalState, ByRef outEvalState As EvalState, ByVal currBaseClassType As System.Type, ByRef outBaseClassType As Type)
    If salRef Is Nothing Then
      Throw New SalEvaluatorException("Null SalReference passed to LookupRefRight.")
    End If
    Dim refItem As SalReferenceSimple = TryCast(salRef, SalReferenceSimple)
    If Not refItem Is Nothing Then

      ' The state the left part ended in decides how this part is looked up: Full has an
      ' instance on the stack, RefOnly only a reference to bind late, and StaticOnly nothing on
      ' the stack.
      Select Case inEvalState
        Case EvalState.Full
          LookupSubRefHasFullContext(refItem, currContextType, outContextType, generalContext, evaluationSteps, outEvalState, currBaseClassType, outBaseClassType)
        Case EvalState.RefOnly
          LookupSubRefHasRef(refItem, currContextType, outContextType, generalContext, evaluationSteps, outEvalState)
        Case EvalState.StaticOnly
          LookupSubRefHasStaticContext(refItem, currContextType, outContextType, generalContext, evaluationSteps, outEvalState, currBaseClassType, outBaseClassType)
      End Select
    Else
      Dim refComplexItem As SalReferenceComplex = TryCast(salRef, SalReferenceComplex)
      If Not refComplexItem Is Nothing Then

        'This only occurs in the template expressions - parenthesis in the expression will cause this
        Select Case inEvalState
          Case EvalState.RefOnly
            LookupSubRefHasRefComplex(refComplexItem, currContextType, outContextType, generalContext, evaluationSteps, outEvalState)
          Case Else
            Throw New SalEvaluatorException("Parenthesis within expression only supported for template expressions.")
        End Select
      End If
    End If
  End Sub

  ''' <summary>
  ''' The default value 0 is not a member. Selects on the state do nothing for it.
  ''' </summary>
  Private Enum EvalState
    Full = 1                 'Expression is to a simple reference following a reference expression a valid syntax
    RefOnly = 2              'Expression contains only a full window reference
    StaticOnly = 3           'Expression contains only a static element.
  End Enum

  ''' <summary>
  ''' The very left-most item. Can only be one of this, window, field, control, MDI (<classname>_<fieldname)
  ''' or a global variable followed by anything in a context
  ''' </summary>
  ''' <param name="salRef">The reference to left lookup.</param>
  ''' <param name="currContextType">The Context IN to this lookup: the current class, hWndMDI, etc.</param>
  ''' <param name="outContextType">A field/variable/control within a class/window. NULL for General/Global Variables</param>
  ''' <param name="generalContext">The hWndItem that contains the reference.</param>
  ''' <param name="evaluationSteps">The evaluationSteps to be added to.</param>
  ''' <param name="outEvalState">How to treat the evalContext: 0 - IsNullRef - No context is set, do not treat any LookupRefLeft,
  ''' evalStep as a ref: 2) full context was found, ref is returned and no GetContext required; 1 - full context (a null refernce to create a full context is OK) , 2 - partial context, ref is returned and no GetContext required, 3 - script based.</param>
  ''' <remarks>Sets variables for the evaluation state for this action. IN may contain a pointer to 1) a full-context
  ''' in which case the evalstate is 2) a pointer to a context where we can only get a ref but we need the call 3) a pointer to a
  ''' script based context.  This also works if IN is null 4) no reference at all. If a pointer to a context is
  ''' available in IN, the outState cannot be 0. IN can never be a 4 since this is called for a the left portion of the
  ''' reference.</remarks>
  Private Shared Sub LookupRefNoContext(ByVal salRef As SalReferenceSimple, ByVal currContextType As Type, ByRef outContextType As Type, ByVal generalContext As SalContext, ByVal evaluationSteps As List(Of EvalOp), ByRef outEvalState As EvalState, ByRef baseClassContext As Type)
    Dim foundClassName As Type = Nothing

    Dim currSelfCtxType As Type
    Dim funcHostCtx As IVariableLookup
    Dim currSelfTopLevelBaseCtx As IVarLookupParent
    Dim currSelfMDI As IVarLookupMDI
    Dim staticFound As Boolean
    Dim myMemInfo As MemberInfo = Nothing

    ' Data Dictionary Lookup Return Variables.
    Dim foundContextType As Type = Nothing
    Dim foundEvalContextElement As Boolean


    'Lookup the type of the current SAL Self Context
    If generalContext.CodeContext Is Nothing Then
      ' A missing code context leaves currSelfCtxType as Nothing. this and Me then throw, and
      ' the current-scope variable lookup is skipped.
      currSelfCtxType = Nothing
    Else
      currSelfCtxType = generalContext.CodeContext.GetType()
    End If

    ' Keywords: this and Me use the code context. hWndForm, hWndItem and hWndMDI are derived
    ' from hWndItem. Each of them leaves the state Full.
    Select Case salRef.Name
      Case "this"

        ' CREATE EVAL STEP TO PUT SELF ON STACK.
        outContextType = currSelfCtxType
        If outContextType Is Nothing Then
          Throw New SalEvaluatorException("Unable to reference keyword ""this"" outside of a class's context.")
        End If
        evaluationSteps.Add(New EvalOpLoadContext(outContextType, EvalContextType.ChildWindowObj))
        outEvalState = EvalState.Full
      Case "hWndForm"
        ' First get the LookupRefNoContext to see a window context exists.
        currSelfTopLevelBaseCtx = GethWndForm(generalContext.hWndItem)
        If Not currSelfTopLevelBaseCtx Is Nothing Then
          outContextType = currSelfTopLevelBaseCtx.GetType()
        Else
          Throw New SalEvaluatorException("Unable to reference keyword ""hWndForm"" where there is not current window context.")
        End If
        'put the contexts on to the eval list
        evaluationSteps.Add(New EvalOpLoadContext(outContextType, EvalContextType.ParentWindowObj, True))
        outEvalState = EvalState.Full
      Case "hWndItem"
        If generalContext.hWndItem Is Nothing Then
          Throw New SalEvaluatorException("Unable to reference keyword ""hWndItem"" where there is not current window context.")
        End If
        outContextType = generalContext.hWndItem.GetType()
        evaluationSteps.Add(New EvalOpLoadContext(outContextType, EvalContextType.ChildWindowObj, True))
        outEvalState = EvalState.Full
      Case "hWndMDI"
        'where does the class of the MDI come from, who is the parent MDI.
        currSelfMDI = GethWndMDI(generalContext.hWndItem)
        If Not currSelfMDI Is Nothing Then
          outContextType = currSelfMDI.GetType
        Else
          Throw New SalEvaluatorException("hWndMDI used in reference when no MDI window exists.")
        End If

        evaluationSteps.Add(New EvalOpLoadContext(outContextType, EvalContextType.MDI, True))
        outEvalState = EvalState.Full
      Case "Me"
        'search as if variable  in the current context
        outContextType = currSelfCtxType
        If outContextType Is Nothing Then
          Throw New SalEvaluatorException("Unable to reference keyword ""Me"" outside of a class's context.")
        End If
        evaluationSteps.Add(New EvalOpLoadContext(outContextType, EvalContextType.ChildWindowObj))
        outEvalState = EvalState.Full
      Case Else
        'first check for the variable
        If Not currSelfCtxType Is Nothing Then staticFound = DataDict.LookupVariable(currSelfCtxType, salRef.Name, myMemInfo, foundContextType, foundEvalContextElement)
        If staticFound Then
          If Not foundEvalContextElement Then
            ' CREATE EVAL STEP TO PUT SELF ON STACK.
            evaluationSteps.Add(New EvalOpLoadContext(currSelfCtxType, EvalContextType.ChildWindowObj))
          End If
        Else
          ' A variable found on the function's host is loaded here and returns Full at once. The
          ' other found paths share the field load further down.
          If TypeOf (generalContext.CodeContext) Is SalFunctionContext Then
            'In SAL, variables can exist on the function context, then only look on the parent of the function
            funcHostCtx = CType(generalContext.CodeContext, SalFunctionContext).GetHost()
            staticFound = DataDict.LookupVariable(funcHostCtx.GetType(), salRef.Name, myMemInfo, foundContextType, foundEvalContextElement)
            If staticFound Then
              If Not foundEvalContextElement Then
                ' CREATE EVAL STEP TO PUT SELF ON STACK.
                evaluationSteps.Add(New EvalOpLoadContext(funcHostCtx.GetType(), EvalContextType.FunctionCtxParent)) 'the function's parent
              End If
              GetEvalOpLoadField(salRef, myMemInfo, generalContext, True, evaluationSteps, foundContextType, Nothing)
              outContextType = foundContextType
              outEvalState = EvalState.Full
              Return
            End If
          End If

          ' Test 2 if in a control is parent / field elements are  in win context

          Dim currSelfControl As IVarLookupControl = TryCast(generalContext.CodeContext, IVarLookupControl)
          If Not currSelfControl Is Nothing Then
            currSelfTopLevelBaseCtx = currSelfControl.GetParent

            If Not currSelfTopLevelBaseCtx Is Nothing Then
              Dim staticGetParentClassType As Type = currSelfTopLevelBaseCtx.GetType

              ' Test 1A - search as if variable  in the parent context
              staticFound = DataDict.LookupVariable(staticGetParentClassType, salRef.Name, myMemInfo, foundContextType, foundEvalContextElement)
              If staticFound Then
                ' A control that is itself a parent loads itself. When the variable's type is
                ' that same control type, the control itself is the result and no field is
                ' loaded.
                If Not foundEvalContextElement Then
                  ' Check if in immediate control's parent's context
                  ' need to get parent
                  If TypeOf (currSelfControl) Is IVarLookupParent Then
                    ' create eval step to put parent on stack.
                    evaluationSteps.Add(New EvalOpLoadContext(currSelfCtxType, EvalContextType.ChildWindowObj))
                    If foundContextType Is currSelfCtxType Then
                      ' Found it, but only need an IVarLookupWindow
                      outContextType = foundContextType
                      outEvalState = EvalState.Full
                      Exit Sub
                    End If
                    evaluationSteps.Add(New EvalOpGetParent(staticGetParentClassType))
                  Else
                    ' create eval step to put parent on stack.
                    evaluationSteps.Add(New EvalOpLoadContext(staticGetParentClassType, EvalContextType.ParentWindowObj))
                  End If
                End If
              Else
                ' Test 1B - is a parent of an embedded control and not immediate parent.
                If TypeOf (currSelfTopLevelBaseCtx) Is IVarLookupControl Then
                  ' We are inside an embedded control, look at the parent of the embedded control.
                  Dim selfControl As IVarLookupControl = CType(currSelfTopLevelBaseCtx, IVarLookupControl)
                  Dim currParentObject As IVarLookupParent = selfControl.GetParent
                  If Not currParentObject Is Nothing Then
                    Dim currParentObjectType As Type = currParentObject.GetType
                    staticFound = DataDict.LookupVariable(currParentObjectType, salRef.Name, myMemInfo, foundContextType, foundEvalContextElement)
                    If staticFound AndAlso Not foundEvalContextElement Then
                      ' create eval step to put parent on stack.
                      evaluationSteps.Add(New EvalOpLoadContext(staticGetParentClassType, EvalContextType.ParentWindowObj))
                      evaluationSteps.Add(New EvalOpGetParent(currParentObjectType))
                    End If
                  End If
                End If
              End If
            End If
          End If
        End If

        ' END OF Test 2

        ' Test global lookup
        If Not staticFound Then staticFound = DataDict.LookupVariable(salRef.Name, myMemInfo, foundContextType, foundEvalContextElement)
        ' Globals are searched only when no scope matched. Every scope's match shares this field
        ' load, with UseValue False so that controls stay objects and their members can follow.
        If staticFound Then
          GetEvalOpLoadField(salRef, myMemInfo, generalContext, False, evaluationSteps, foundContextType, Nothing)
          ' Dynamic classes and concrete types allow full member access. An interface-typed
          ' entry yields only a reference, so the parts after it are bound late.
          If Not foundContextType.GetInterface("IVarLookupFunClass") Is Nothing Then
            'Dynamic class.
            outEvalState = EvalState.Full
          ElseIf Not foundContextType.IsInterface Then
            'Is window component or variable only.
            outEvalState = EvalState.Full
          Else
            'Global are encapsulated in a static holder class per window, therefore, we can only get a ref .
            outEvalState = EvalState.RefOnly
          End If
          outContextType = foundContextType
          Exit Sub
        End If
        ' Last, the name may be a class. A top-level window class is fetched through its static
        ' myref getter. Any other class applies only if the running context is that class or
        ' derives or delegates from it; otherwise only static members can follow.
        staticFound = DataDict.LookupClassName(salRef.Name, foundClassName)
        If staticFound Then
          Dim funcFoundClassName As System.Reflection.MethodInfo = Nothing
          If IsTopLevelWindow(foundClassName, funcFoundClassName) Then
            evaluationSteps.Add(New EvalOpGetForm(funcFoundClassName, salRef.Name))
            outEvalState = EvalState.Full
            outContextType = foundClassName
            Exit Sub
          Else
            Dim myPossContextType As Type = Nothing
            Dim isByDelegate As Boolean
            Dim isParentByDelegate As Boolean
            'This is the class name of a possible dynamic control
            'Check if the context is the current context and can be added easily:
            If Not generalContext Is Nothing AndAlso Not generalContext.CodeContext Is Nothing Then myPossContextType = generalContext.CodeContext.GetType
            If Not myPossContextType Is Nothing AndAlso (myPossContextType Is foundClassName OrElse IsSubclassOf(myPossContextType, foundClassName, isByDelegate)) Then
              'Possible context for the reference available.
              Dim addContext As EvalContextType
              ' A context that is a parent is loaded as ParentWindowObj; any other context is
              ' loaded as ChildWindowObj.
              If IsSubclassOf(myPossContextType, GetType(IVarLookupParent), isParentByDelegate) Then
                addContext = EvalContextType.ParentWindowObj
              Else
                addContext = EvalContextType.ChildWindowObj
              End If
              ' With delegation, the running context type is used for later lookups and the
              ' found class is passed on as the base class.
              If isByDelegate Then
                'The context is the delegating class, the found class is its base
                outContextType = myPossContextType
                baseClassContext = foundClassName
              Else
                outContextType = foundClassName
              End If

              'Current Context is the Correct Class
              Dim currLoadContextEvalOp As New EvalOpLoadContext(outContextType, addContext)
              evaluationSteps.Add(currLoadContextEvalOp)
              outEvalState = EvalState.Full

            Else
              'Context type and call are incompatible
              outEvalState = EvalState.StaticOnly
              ' No steps are added here because nothing is on the stack; only static members may
              ' follow.
              outContextType = foundClassName
            End If

          End If
        Else
          Throw New SalEvaluatorException("Unable to find the leftmost element, (" & salRef.Name & "), in this reference.")
        End If
    End Select
  End Sub

  ''' <summary>
  ''' Given a current class context (qualifier) in an expression, look up the current reference item, salRef.
  ''' </summary>
  ''' <param name="simpleRef">Item reference Item to try to lookup.</param>
  ''' <param name="currContextType">This is the class Type that holds the item to lookup.</param>
  ''' <param name="outContextType">This is the Class Type where the current item Lookup resolves to.</param>
  ''' <param name="generalContext">The hWndItem in which the lookup is occuring.</param>
  ''' <param name="evaluationSteps">The evaluationSteps to be added onto.</param>
  ''' <param name="outEvalState">Always set to StaticFunOnly</param>
  ''' <remarks>Only allows references to functions, constants or dynamic class type refrences.</remarks>
  Private Shared Sub LookupSubRefHasStaticContext(ByVal simpleRef As SalReferenceSimple, ByVal currContextType As System.Type, ByRef outContextType As System.Type, ByVal generalContext As SalContext, ByRef evaluationSteps As System.Collections.Generic.List(Of EvalOp), ByRef outEvalState As EvalState, ByVal currBaseClassType As System.Type, ByRef outBaseClassType As Type)

    Dim staticFound As Boolean
    Dim myMemInfo As MemberInfo = Nothing
    Dim classClassContext As Type
    Dim tempClass As Type = Nothing
    Dim isStaticElement As Boolean
    Dim onInheritance As Boolean


    ' A base class recorded by an earlier qualifier narrows the lookup.
    If Not currBaseClassType Is Nothing Then
      staticFound = DataDict.LookupVariable(currContextType, simpleRef.Name, myMemInfo, tempClass, isStaticElement, currBaseClassType, Nothing)
    Else
      staticFound = DataDict.LookupVariable(currContextType, simpleRef.Name, myMemInfo, tempClass, isStaticElement)
    End If

    If staticFound Then
      ' An instance member behind a class qualifier is reachable only when the running code is
      ' in that class, or in a class that derives or delegates from it. The current context is
      ' loaded as the instance.
      If Not isStaticElement Then
        Dim currGeneralContextType As Type = generalContext.CodeContext.GetType()
        If currGeneralContextType Is currContextType OrElse IsSubclassOf(currGeneralContextType, currContextType, onInheritance) Then
          'Context type and current call context are the same, look up the ref Type Reference againts this space
          Dim lookupType As Type
          Dim cxtBaseClass As Type = Nothing
          ' With delegation, lookups move to the running type and the qualifier class becomes
          ' the base class.
          If onInheritance Then
            lookupType = currGeneralContextType
            cxtBaseClass = currContextType
          Else
            lookupType = currContextType
          End If

          'Current Context is the Correct Class
          Dim currLoadContextEvalOp As New EvalOpLoadContext(lookupType, EvalContextType.ChildWindowObj)
          evaluationSteps.Add(currLoadContextEvalOp)
          LookupSubRefHasFullContext(simpleRef, lookupType, outContextType, generalContext, evaluationSteps, outEvalState, cxtBaseClass, outBaseClassType)
        Else
          ' A control member of an unrelated class is loaded through a context typed as the
          ' qualifier class.
          If Not tempClass.GetInterface("IVarLookupControl") Is Nothing Then
            evaluationSteps.Add(New EvalOpLoadContext(currContextType, EvalContextType.ChildWindowObj))
            outEvalState = EvalState.Full
            outContextType = tempClass
          Else
            Throw New SalEvaluatorException("With a Class Qualifer expect a class variable.", Nothing)
          End If
        End If
      Else
        GetEvalOpLoadField(simpleRef, myMemInfo, generalContext, False, evaluationSteps, tempClass, Nothing)
        ' A static member needs no instance. The next state comes from the member's type.
        classClassContext = GetMemberType(myMemInfo)
        ' A window handle variable continues late-bound, a dynamic class allows full access, and
        ' anything else stays static.
        If MemberIsWindowHandleVar(classClassContext) Then
          outEvalState = EvalState.RefOnly 'No test if handle variable or class name.
        ElseIf Not classClassContext.GetInterface("IVarLookupFunClass") Is Nothing Then
          outEvalState = EvalState.Full
        Else
          outEvalState = EvalState.StaticOnly
        End If
        outContextType = classClassContext
      End If
    Else
      Throw New SalEvaluatorException("Unable to find the reference element, (" & _
                                       simpleRef.Name & "), in the class, (" & currContextType.Name & ".")
    End If
  End Sub

  ''' <summary>
  ''' Given a class context and a reference item, look it up and put it on the stack, converting it to an object reference.
  ''' </summary>
  ''' <param name="salRefSimple">Item reference Item to try to lookup.</param>
  ''' <param name="currContextType">This is the class context in which the item is to be lookuped up and thus has the item in its Data Dictionary.</param>
  ''' <param name="outContextType">This is the Class Type where the current item Lookup resolves to.</param>
  ''' <param name="generalContext">The hWndItem in which the lookup is occuring.</param>
  ''' <param name="evaluationSteps">The evaluationSteps to be added onto.</param>
  ''' <param name="outEvalState">Always set to "refOnly".  Basically a ref refrence is known so use the ref in the previous context to provide the context for this ref.</param>
  Private Shared Sub LookupSubRefHasRef(ByVal salRefSimple As SalReferenceSimple, ByVal currContextType As System.Type, ByRef outContextType As System.Type, ByVal generalContext As SalContext, ByRef evaluationSteps As System.Collections.Generic.List(Of EvalOp), ByRef outEvalState As EvalState)
    Dim myClassClassContext As Type = Nothing
    Dim foundClassContext As Boolean
    foundClassContext = DataDict.LookupClassName(salRefSimple.Name, myClassClassContext)

    ' A class name at this point is a cast of the current reference, not a member, and the state
    ' becomes Full.
    If foundClassContext Then
      'Even if a ref is the context, class name should search as the lowest base item.
      outEvalState = EvalState.Full
      outContextType = myClassClassContext

      evaluationSteps.Add(New EvalOpCastRef(outContextType))
    Else
      'Else, will need to get context off of the ref.
      GetEvalOpLoadLateField(salRefSimple, generalContext, True, evaluationSteps, Nothing)
      ' Otherwise the member is read by name at run time and the chain stays late-bound.
      outEvalState = EvalState.RefOnly
    End If

    ' Both branches leave outContextType as whatever the class-name lookup returned.
    outContextType = myClassClassContext
  End Sub

  ''' <summary>
  ''' Given a class context and a reference item, look it up and put it on the stack, converting it to an object reference.
  ''' </summary>
  ''' <param name="salRef">Item reference Item to try to lookup.</param>
  ''' <param name="currContextType">This is the class context in which the item is to be lookuped up and thus has the item in its Data Dictionary.</param>
  ''' <param name="outContextType">This is the Class Type where the current item Lookup resolves to.</param>
  ''' <param name="generalContext">The hWndItem in which the lookup is occuring.</param>
  ''' <param name="evaluationSteps">The evaluationSteps to be added onto.</param>
  ''' <param name="outEvalState">Always set to "refOnly".  Basically a ref refrence is known so use the ref in the previous context to provide the context for this ref.</param>
  ''' <remarks>This is used in templates when the expression context is another template, thus it is in full parse mode by prepator (no lookup of classes is possible).
  ''' e.g. <@"company"."master"."contact"."name"."legal"@></remarks>
  Private Shared Sub LookupSubRefHasRefComplex(ByVal salRef As SalReferenceComplex, ByVal currContextType As System.Type, _
                      ByRef outContextType As System.Type, ByVal generalContext As SalContext, _
                      ByRef evaluationSteps As System.Collections.Generic.List(Of EvalOp), _
                      ByRef outEvalState As EvalState)
    LookupSubRefHasRefComplexRec(salRef, outContextType)
    outEvalState = EvalState.Full
  End Sub

  Private Shared Sub LookupSubRefHasRefComplexRec(ByVal salRef As SalReference, ByRef outContextType As System.Type)
    Dim classClassContextleft As Type = Nothing
    Dim foundClassContextleft As Boolean
    Dim classClassContextRight As Type = Nothing
    Dim foundMemberRight As Boolean
    Dim foundTemplateContext As Boolean
    Dim foundItem As MemberInfo = Nothing

    ' This resolves only types and emits no steps. The leftmost part must be a class name, and
    ' each right part must be a simple member of the type found so far. A right part that is not
    ' simple makes the CType throw InvalidCastException.
    Dim simpleRef As SalReferenceSimple = TryCast(salRef, SalReferenceSimple)
    If Not simpleRef Is Nothing Then
      foundClassContextleft = DataDict.LookupClassName(simpleRef.Name, classClassContextleft)
      If foundClassContextleft Then
        outContextType = classClassContextleft
        Exit Sub
      Else
        Throw New SalEvaluatorException("Unable to find the reference element, (" & simpleRef.Name & ").")
      End If
    End If
    Dim complexRef As SalReferenceComplex = TryCast(salRef, SalReferenceComplex)
    If Not complexRef Is Nothing Then
      LookupSubRefHasRefComplexRec(complexRef.Left, classClassContextleft)
      foundMemberRight = DataDict.LookupVariable(classClassContextleft, CType(complexRef.Right, SalReferenceSimple).Name, foundItem, classClassContextRight, foundTemplateContext)
      If foundMemberRight Then
        outContextType = classClassContextRight
        Exit Sub
      Else
        Throw New SalEvaluatorException("Unable to find the reference element, (" & CType(complexRef.Right, SalReferenceSimple).Name & "), in the class, (" & classClassContextleft.Name & ".")
      End If
    End If
    Throw New SalEvaluatorException("LookupSubRefHasRefComplexRec salRef neither simple nor complex.")
  End Sub

  ''' <summary>
  ''' Given a class context and a reference item, look it up and put it on the stack, converting it to an object reference.
  ''' </summary>
  ''' <param name="simpleRef">Item reference Item to try to lookup.</param>
  ''' <param name="currContextType">This is the class context in which the item is to be lookuped up and thus has the item in its Data Dictionary.</param>
  ''' <param name="outContextType">This is the Class Type where the current item Lookup resolves to.</param>
  ''' <param name="generalContext">The hWndItem in which the lookup is occuring.</param>
  ''' <param name="evaluationSteps">The evaluationSteps to be added onto.</param>
  ''' <param name="outEvalState">Always set to "refOnly".  Basically a ref refrence is known so use the ref in the previous context to provide the context for this ref.</param>
  Private Shared Sub LookupSubRefHasFullContext(ByVal simpleRef As SalReferenceSimple, ByVal currContextType As System.Type, ByRef outContextType As System.Type, ByVal generalContext As SalContext, ByRef evaluationSteps As System.Collections.Generic.List(Of EvalOp), ByRef outEvalState As EvalState, ByVal currBaseClassType As System.Type, ByRef outBaseClassType As Type)
    Dim staticFound As Boolean
    Dim myMemInfo As MemberInfo = Nothing
    Dim classClassContext As Type = Nothing
    Dim isStaticElement As Boolean
    Dim onInheritance As Boolean

    If Not currBaseClassType Is Nothing Then
      staticFound = DataDict.LookupVariable(currContextType, simpleRef.Name, myMemInfo, classClassContext, isStaticElement, currBaseClassType, Nothing)
    Else
      staticFound = DataDict.LookupVariable(currContextType, simpleRef.Name, myMemInfo, classClassContext, isStaticElement)
    End If

    If staticFound Then
      ''Formerly was called getting object if is static and the item was a variable for class level members that are value types, but their pointers are no fixed.
      GetEvalOpLoadField(simpleRef, myMemInfo, generalContext, False, evaluationSteps, classClassContext, Nothing)
      ' UseValue False loads the member object itself, so a control stays a control and its
      ' members can follow.
      If MemberIsWindowHandleVar(classClassContext) Then
        ' A window handle keeps the previous outContextType; only the state changes to RefOnly.
        outEvalState = EvalState.RefOnly 'No test if handle variable or class name.
      ElseIf isStaticElement Then
        evaluationSteps.Add(New EvalOpPop)
        outEvalState = EvalState.StaticOnly
        outContextType = classClassContext
      Else
        outEvalState = EvalState.Full
        outContextType = classClassContext
      End If
    Else
      ' A name that is not a member may be a class qualifier. The current class or one of its
      ' bases keeps the same instance and records the base class for the next lookup. From an
      ' MDI, a top-level class name selects that MDI child by name.
      staticFound = DataDict.LookupClassName(simpleRef.Name, classClassContext)
      If staticFound Then
        Dim isByD As Boolean
        If classClassContext Is currContextType OrElse IsSubclassOf(classClassContext, currContextType, isByD) Then
          outEvalState = EvalState.Full
          outContextType = currContextType
          'Set the outbaseclass here
          outBaseClassType = classClassContext
        ElseIf IsSubclassOf(currContextType, GetType(IVarLookupMDI), isByD) AndAlso IsSubclassOf(classClassContext, GetType(IVarLookupTopLevel), isByD) Then
          evaluationSteps.Add(New EvalOpGetMDIChild(classClassContext, simpleRef.Name))
          outEvalState = EvalState.Full
          outContextType = classClassContext
        Else
          Throw New SalEvaluatorException("Class or Window Qualifier (" & simpleRef.Name & ") given that does not match the type expected (" & currContextType.Name & ").")
        End If
      Else
        Throw New SalEvaluatorException("Unable to lookup (" & simpleRef.Name & ").") 'should never end up here
      End If
    End If
  End Sub


  ''' <summary>
  ''' Given the type System member info, return the member's type.
  ''' </summary>
  ''' <param name="memInfo">Reflector lookup item object</param>
  ''' <returns>Returns the reflected Type of the member of the given field or property.</returns>
  Private Shared Function GetMemberType(ByVal memInfo As System.Reflection.MemberInfo) As Type
    Dim foundMemberInfo As Type = Nothing
    Dim fieldInfo As FieldInfo = TryCast(memInfo, FieldInfo)
    If Not fieldInfo Is Nothing Then
      foundMemberInfo = fieldInfo.FieldType
    Else
      Dim propInfo As PropertyInfo = TryCast(memInfo, PropertyInfo)
      If Not propInfo Is Nothing Then
        foundMemberInfo = propInfo.PropertyType
      End If
    End If
    Return foundMemberInfo
  End Function

  ''' <summary>
  ''' Test if the supplied Member Info object is static or not.
  ''' </summary>
  ''' <param name="memInfo">The member info object to test.</param>
  ''' <returns>True if the memberinfo object is a static field.</returns>
  Private Shared Function IsMemberStatic(ByVal memInfo As System.Reflection.MemberInfo) As Boolean
    ' Only fields are tested; properties always count as instance members.
    Dim fieldInfo As FieldInfo = TryCast(memInfo, FieldInfo)
    If Not fieldInfo Is Nothing Then
      Return fieldInfo.IsStatic
    Else
      Return False
    End If
  End Function

  Private Shared Function IsTopLevelWindow(ByVal classType As Type, ByRef myRefMethodInfo As System.Reflection.MethodInfo) As Boolean
    If Not classType Is Nothing Then
      If Not classType.GetInterface("IVarLookupTopLevel") Is Nothing Then
        ' The class needs a public static property named exactly myref, matched
        ' case-sensitively. If it is missing, GetProperty returns Nothing, the call on it throws
        ' NullReferenceException, and that is caught to return False.
        Try
          myRefMethodInfo = CType(classType.GetProperty("myref", BindingFlags.Public Or BindingFlags.Static Or BindingFlags.GetProperty).GetGetMethod(), Reflection.MethodInfo)
        Catch NullRefExcept As System.NullReferenceException
          myRefMethodInfo = Nothing
          Return False
        End Try
        Return True
      Else
        Return False
      End If
    Else
      Return False
    End If

  End Function
  ''' <summary>
  ''' Is childClass a subclass or implements (onInheritance) from parentClass?.  Get true if the class provided is derived of or implements or is itself,
  ''' regardless of if it is mandatory (i.e an interface) or it is an inherited or a delegated/aggregated base class.
  ''' </summary>
  ''' <param name="childClass">The Type to test to see if it is a child class of the parent.</param>
  ''' <param name="parentClass">The Type to test to see if it is a parent class of the child.</param>
  ''' <param name="isByDelegation">Passed by reference and set to whether or not the parent class is a Delegated class.</param>
  ''' <returns>Returns true if either the child is a child of the parent (normal chain), implements the Mandatory Interface of the parent,
  ''' or if it implements the interface of the delegated parent class.</returns>
  ''' <remarks>Sets the isByDelegate to TRUE if the child class implements the interface the parent class is delegating to. 
  ''' This ensures that the appropriate class is passed to the lookups for static classes like functions and constants.  You need to jump down to the child and do
  ''' a lookup from the child type, not from the parent, which is typically just an interface, but the underlying static classes the parent class is delegating to.</remarks>
  Friend Shared Function IsSubclassOf(ByVal childClass As System.Type, ByVal parentClass As System.Type, ByRef isByDelegation As Boolean) As Boolean
    ' Interface parents are matched by simple Name only, so two interfaces with the same name in
    ' different namespaces count as a match. A type is never reported as its own subclass here,
    ' so callers test equality first.
    isByDelegation = False
    If Not childClass Is Nothing AndAlso Not parentClass Is Nothing Then
      If parentClass.IsInterface Then
        'First test if the parents interface is a manditory one
        Return Not childClass.GetInterface(parentClass.Name) Is Nothing

      ElseIf childClass.IsSubclassOf(parentClass) Then
        'The next case is if the class is a child of the parent class 
        Return True
      Else
        'Check if the class is a peer (aggregated) class linked to by Delegation Type Code,
        'e.g. s_hello is the class that contains the global variable code.
        Dim interfaceName As String = "I" & parentClass.Name
        ' Delegation means the parent class implements "I" plus its own name and the child
        ' implements an interface of that same name. Example: a parent Abc implementing IAbc,
        ' with a child that also implements IAbc, gives True with isByDelegation True.
        If parentClass.GetInterface(interfaceName) Is Nothing Then
          'No Interface!
        ElseIf Not childClass.GetInterface(interfaceName) Is Nothing Then
          'Check is its a delegation
          isByDelegation = True
          Return True
        Else
          'No relationship at all
          Return False
        End If
      End If
    Else
      Return False
    End If
    Return False
  End Function

  Private Shared Function MemberIsWindowHandleVar(ByVal myType As System.Type) As Boolean
    ' Only interface types count as handle variables, plus any type named SalWindowArray,
    ' matched by simple name.
    If Not myType Is Nothing AndAlso myType.IsInterface AndAlso (myType Is GetType(IVarLookupWindow) OrElse Not myType.GetInterface("IVarLookupWindow") Is Nothing) Then
      Return True
    ElseIf Not myType Is Nothing AndAlso myType.Name = "SalWindowArray" Then
      Return True
    Else
      Return False
    End If
  End Function

  ''' <summary>
  ''' Boxes the indexes into an Object() in argument order. There is one helper per rank, 1 to 5,
  ''' the same range ArgList accepts.
  ''' </summary>
  Public Shared Function MakeIndexArray1(ByVal index1 As Integer) As Object()
    Dim myReturnSet(0) As Object
    myReturnSet(0) = index1
    Return myReturnSet
  End Function

  Public Shared Function MakeIndexArray2(ByVal index1 As Integer, ByVal index2 As Integer) As Object()
    Dim myReturnSet(1) As Object
    myReturnSet(0) = index1
    myReturnSet(1) = index2
    Return myReturnSet
  End Function

  Public Shared Function MakeIndexArray3(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer) As Object()
    Dim myReturnSet(2) As Object
    myReturnSet(0) = index1
    myReturnSet(1) = index2
    myReturnSet(2) = index3
    Return myReturnSet
  End Function

  Public Shared Function MakeIndexArray4(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, ByVal index4 As Integer) As Object()
    Dim myReturnSet(3) As Object
    myReturnSet(0) = index1
    myReturnSet(1) = index2
    myReturnSet(2) = index3
    myReturnSet(3) = index4
    Return myReturnSet
  End Function

  Public Shared Function MakeIndexArray5(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer, ByVal index4 As Integer, ByVal index5 As Integer) As Object()
    Dim myReturnSet(4) As Object
    myReturnSet(0) = index1
    myReturnSet(1) = index2
    myReturnSet(2) = index3
    myReturnSet(3) = index4
    myReturnSet(4) = index5
    Return myReturnSet
  End Function
End Class
