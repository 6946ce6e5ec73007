Imports System
Imports System.Reflection
Imports System.Security.Permissions

Public Class SalReflection
	Private Sub New()
	End Sub

	''' <summary>
	''' Based upon callers assembly and namespace, determine if obj is derived from className.
	''' </summary>
	''' <param name="obj">Object to check as derived.</param>
	''' <param name="className">Name within caller's assembly of base class to check.</param>
	''' <returns>True if object is derived from the base class specified; False otherwise.</returns>
	Public Shared Function ObjIsDerived(obj As SalFunctionalClass, ByVal className As String) As Boolean
		If (obj Is Nothing) Then Return False

		' This is the assembly of the method that called ObjIsDerived. Routing the call
		' through another helper changes which assembly is searched.
		Dim reflectCallingAssembly As Assembly = Assembly.GetCallingAssembly
		' The class is looked up under the namespace of the entry point's type. For example,
		' an entry point in App.Main with className "Customer" gives "App.Customer". The
		' calling assembly must therefore have an entry point.
		Dim baseTypeName As String = reflectCallingAssembly.EntryPoint.DeclaringType.Namespace
		Dim checkClassType As Type = reflectCallingAssembly.GetType(baseTypeName & "." & className)

		' An unknown class name answers False rather than throwing.
		If (checkClassType Is Nothing) Then Return False

		Return ObjIsDerived(obj, checkClassType)
	End Function

	''' <summary>
	''' Determine if obj, or an object reached through a delegation link, is derived from type.
	''' </summary>
	''' <param name="obj">Object to check as derived.</param>
	''' <param name="type">Base class Type to check as base.</param>
	''' <returns>True if object is derived from the base class specified; False otherwise.</returns>
	Public Shared Function ObjIsDerived(ByVal obj As Object, ByVal type As System.Type) As Boolean
		' Does the object's type directly qualify
		' Or Do any of the fields in the object carry the 'SalDelegationLink' attribute &
		' does the indirected object qualify.
		If (type.IsAssignableFrom(obj.GetType)) Then Return True

		' Walk the fields of the object looking for a deligation link attribute.
		For Each fi As FieldInfo In obj.GetType.GetFields
			' Only public fields are scanned. Each one carrying SalDelegationLinkAttribute is
			' followed depth-first, and the first linked object that qualifies ends the
			' search.
			Dim attribs() As Object = fi.GetCustomAttributes(GetType(SalDelegationLinkAttribute), False)
			If (attribs.Length > 0) Then

				' Pull the other object out of the field and check it.
				Dim refObj As Object = fi.GetValue(obj)
				If (refObj IsNot Nothing AndAlso ObjIsDerived(refObj, type)) Then Return True
			End If
		Next

		' Either the object doesn't qualify or it's qualification is not through a delegation link.
		Return False

	End Function

	Public Shared Function LateGetHelper(hostObject As Object, variableName As String, ByRef foundValue As Object) As Boolean
		' Returns False on a miss instead of throwing.
		Return SalReflection.LateGetHelper(hostObject, variableName, foundValue, False)
	End Function


	<ReflectionPermissionAttribute(SecurityAction.Demand, Flags:=(ReflectionPermissionFlag.MemberAccess Or ReflectionPermissionFlag.TypeInformation Or ReflectionPermissionFlag.ReflectionEmit Or ReflectionPermissionFlag.RestrictedMemberAccess))> _
	Public Shared Function LateGetHelper(hostObject As Object, variableName As String, ByRef foundValue As Object, errorOnNotFound As Boolean) As Boolean

		Try
			' The direct lookup includes non-public, static and inherited static fields.
			' Delegation links are followed only when this misses.
			Dim fi As FieldInfo = hostObject.GetType.GetField(variableName, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.FlattenHierarchy)
			If (Not fi Is Nothing) Then
				' Fields whose type implements IVarLookupFieldString yield the wrapped value
				' from GetObjectValue, not the wrapper object.
				If (GetType(IVarLookupFieldString).IsAssignableFrom(fi.FieldType)) Then
					' Handle varlookup fields that implement a different interface
					Dim varLookupField As IVarLookupFieldString = CType(fi.GetValue(hostObject), IVarLookupFieldString)
					foundValue = varLookupField.GetObjectValue()
				Else
					foundValue = fi.GetValue(hostObject)
				End If
				fi = Nothing
				Return True
			End If

			' First scan non-housekeeping variables...
			Dim fields As FieldInfo() = hostObject.GetType.GetFields()

			' Delegation links are found among public fields only, in the order GetFields
			' returns them. The first link holding the name supplies the value.
			Dim slx As Integer
			For slx = 0 To fields.GetUpperBound(0)
				Dim delegationLinkAttributes() As Object = fields(slx).GetCustomAttributes(GetType(SalDelegationLinkAttribute), False)
				If (delegationLinkAttributes.Length > 0) Then
					' This is a delegation object, navigate to it.
					Dim containedObject As Object = fields(slx).GetValue(hostObject)
					' Recursion uses the non-throwing overload, so only the outermost call
					' raises SalReflectionException. A miss in one delegated object just moves
					' on to the next link.
					If (SalReflection.LateGetHelper(containedObject, variableName, foundValue)) Then
						containedObject = Nothing
						Return True
					End If
					containedObject = Nothing
				End If
			Next

		Catch ex As Exception
			' Any reflection failure is logged and then treated as not found. The result is
			' False, or SalReflectionException when errorOnNotFound is set.
			SalTrace.WriteLine("SalReflection", "LateGetHelper", "Exception Occurred: " & ex.Message, TraceLevel.Error)
		End Try

		If (errorOnNotFound) Then
			SalTrace.WriteLine("SalReflection", "LateGetHelper", "Could not find member variable named '" & variableName & "'.", TraceLevel.Warning)
			Throw New SalReflectionException("Could not find member variable named '" & variableName & "'.")
		End If
		Return False

	End Function


	Public Shared Function LateSetHelper(hostObject As Object, variableName As String, ByRef newValue As Object) As Boolean
		Return SalReflection.LateSetHelper(hostObject, variableName, newValue, False)
	End Function

	<ReflectionPermissionAttribute(SecurityAction.Demand, Flags:=(ReflectionPermissionFlag.MemberAccess Or ReflectionPermissionFlag.TypeInformation Or ReflectionPermissionFlag.ReflectionEmit Or ReflectionPermissionFlag.RestrictedMemberAccess))> _
	Public Shared Function LateSetHelper(hostObject As Object, variableName As String, ByRef newValue As Object, errorOnNotFound As Boolean) As Boolean

		Try

			Dim fi As FieldInfo = hostObject.GetType.GetField(variableName, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.FlattenHierarchy)
			If (Not fi Is Nothing) Then
				' A wrapper field keeps its instance, and the value goes through
				' SetObjectValue instead of replacing the field.
				If (GetType(IVarLookupFieldValue).IsAssignableFrom(fi.FieldType)) Then
					' Handle varlookup fields that implement a different interface
					Dim varLookupField As IVarLookupFieldValue = CType(fi.GetValue(hostObject), IVarLookupFieldValue)
					varLookupField.SetObjectValue(newValue)
				Else
					' There is no type conversion here, unlike LateSetEvaluator, so the value
					' must already fit the field type.
					fi.SetValue(hostObject, newValue)
					fi = Nothing
				End If
				Return True
			End If

			' First scan non-housekeeping variables...
			Dim fields As FieldInfo() = hostObject.GetType.GetFields()

			Dim slx As Integer
			For slx = 0 To fields.GetUpperBound(0)
				Dim delegationLinkAttributes() As Object = fields(slx).GetCustomAttributes(GetType(SalDelegationLinkAttribute), False)
				If (delegationLinkAttributes.Length > 0) Then
					' This is a delegation object, navigate to it.
					Dim containedObject As Object = fields(slx).GetValue(hostObject)
					' Only the first delegated object that accepts the name is written.
					If (SalReflection.LateSetHelper(containedObject, variableName, newValue)) Then Return True
					containedObject = Nothing
				End If
			Next

		Catch ex As Exception
			SalTrace.WriteLine("SalReflection", "LateSetHelper", "Exception Occurred: " & ex.Message, TraceLevel.Error)
		End Try

		If (errorOnNotFound) Then
			SalTrace.WriteLine("SalReflection", "LateSetHelper", "Could not find member variable named '" & variableName & "'.", TraceLevel.Warning)
			Throw New SalReflectionException("Could not find member variable named '" & variableName & "'.")
		End If
		Return False
	End Function

	Public Shared Function ObjGetType(obj As SalFunctionalClass) As String
		Try
			' Returns the short type name, without namespace.
			Return obj.GetType().Name
		Catch ex As NullReferenceException
			' A Nothing argument gives an empty string instead of an exception.
			SalTrace.WriteLine("SalRelection", "ObjGetType must have a non-null argument.", ex.Message, TraceLevel.Error)
			Return String.Empty
		Catch ex As Exception
			SalTrace.WriteLine("SalRelection", "ObjGetType", ex.Message, TraceLevel.Error)
			Return String.Empty
		End Try
	End Function
	''' <summary>
	''' Resolved once when the class is initialized. Invoke then works on any object
	''' implementing IVarLookupFieldValue.
	''' </summary>
	Private Shared _getObjectValueMethod As MethodInfo = GetType(IVarLookupFieldValue).GetMethod("GetObjectValue")
	Private Shared _setObjectValueMethod As MethodInfo = GetType(IVarLookupFieldValue).GetMethod("SetObjectValue")

	''' <summary>
	''' This method is shimmed to LateGetEvaluator for the time being.
	''' </summary>
	Public Shared Function LateGetEvaluatorArrayEle(hostObject As IVariableLookup, indexes() As Object, variableName As String, forceToValue As Boolean) As Object
		' The argument order changes here: this method takes indexes before the name, while
		' LateGetEvaluator takes the name first.
		Return SalReflection.LateGetEvaluator(hostObject, variableName, indexes, forceToValue)
	End Function

	<ReflectionPermissionAttribute(SecurityAction.Demand, Flags:=(ReflectionPermissionFlag.MemberAccess Or ReflectionPermissionFlag.TypeInformation Or ReflectionPermissionFlag.ReflectionEmit Or ReflectionPermissionFlag.RestrictedMemberAccess))> _
	Public Shared Function LateGetEvaluator(hostObject As IVariableLookup, variableName As String, indexes() As Object, forceToValue As Boolean) As Object

		Dim msg As String

		' Find the member
		Dim members As MemberInfo() = Nothing
		Dim member As MemberInfo = Nothing
		Dim fldInfo As System.Reflection.FieldInfo
		Dim propInfo As System.Reflection.PropertyInfo
		Dim itemValue As Object = Nothing

		Try

			members = hostObject.GetType.GetMember(variableName, _
			 BindingFlags.Public Or BindingFlags.NonPublic Or _
			 BindingFlags.Instance Or BindingFlags.Static Or _
			 BindingFlags.FlattenHierarchy Or _
			 BindingFlags.GetProperty Or BindingFlags.GetField)

			' Check to see if anything was found
			If (Not members Is Nothing AndAlso members.Length > 0) Then
				' Found member(s)
				' Take the first one
				member = members(0)
				' Duplicate names only log a warning. The first member returned by GetMember
				' is used, and GetMember gives no fixed order.
				If (members.Length > 1) Then
					' Found more than one member with this name in this type
					' This is a error in the code gen.
					SalTrace.WriteLine("SalReflection", "LateGetEvaluator", "More than one member variable named: '" & variableName & "'.", TraceLevel.Warning)
				End If
			Else
				' Nothing was found, check for arguments first
				If (variableName = "lParam") Then
					' The last Windows message's lParam and wParam are used only when the host
					' has no member of that name, so a member named lParam hides them.
					Return WindowsMsgEventArgs.LastMsg.lParam()
				ElseIf (variableName = "wParam") Then
					Return WindowsMsgEventArgs.LastMsg.wParam
				Else
					msg = "Could not find member variable named: '" & variableName & "'."
					SalTrace.WriteLine("SalReflection", "LateGetEvaluator", msg, TraceLevel.Error)
					Throw New SalReflectionException(msg)
				End If
			End If

			' Need to handle Field vs Property for the retrieval.
			fldInfo = TryCast(member, System.Reflection.FieldInfo)
			If (Not fldInfo Is Nothing) Then
				itemValue = fldInfo.GetValue(hostObject)
			Else
				propInfo = TryCast(member, System.Reflection.PropertyInfo)
				If (Not propInfo Is Nothing) Then
					' indexes goes to the property getter as well, so a non-indexed property
					' needs indexes to be Nothing or empty.
					itemValue = propInfo.GetValue(hostObject, indexes)
				Else
					msg = "Member found for : '" & variableName & "', but it is not a Field or Property.  Contact Mellenia technical support."
					SalTrace.WriteLine("SalReflection", "LateGetEvaluator", msg, TraceLevel.Error)
					Throw New SalReflectionException(msg)
				End If
			End If

			' A wrapper is unwrapped only with forceToValue. Otherwise the wrapper object
			' itself is returned.
			If TypeOf itemValue Is IVarLookupFieldValue AndAlso forceToValue Then

				Dim retVal As Object = Nothing
				If (Not SalReflection._getObjectValueMethod Is Nothing) Then

					retVal = _getObjectValueMethod.Invoke(itemValue, Nothing)
					Return retVal

				Else
					msg = "MethodInfo for GetObjectValue not set. Could not perform lookup of: '" & variableName & "'.  Contact Mellenia Technical Support."
					SalTrace.WriteLine("SalReflection", "LateGetEvaluator", msg, TraceLevel.Error)
					Throw New SalReflectionException(msg)
				End If
			ElseIf TypeOf itemValue Is SalBaseArray AndAlso Not indexes Is Nothing Then

				Dim retVal As Object = Nothing
				Dim containedType As Type = CType(itemValue, SalBaseArray).ArrayType
				Dim indexCount As Integer = indexes.Length
				' The Item overload is picked by index count; for example, two indexes select
				' a two-parameter Item. If none matches, the count is beyond what the array
				' type supports.
				Dim getPropInfo As PropertyInfo = SalEvaluator.GetArrayItemPropertyInfo(itemValue.GetType, indexCount)
				If (Not getPropInfo Is Nothing) Then
					retVal = getPropInfo.GetValue(itemValue, indexes)
					Return retVal
				Else
					msg = "Unable to find an Item property for the array reference: '" & variableName & "'.  Possible issue is that the number of array indexes exceeds the number supported."
					SalTrace.WriteLine("SalReflection", "LateGetEvaluator", msg, TraceLevel.Error)
					Throw New SalReflectionException(msg)
				End If

			Else
				Return itemValue
			End If

		Catch ex As SalReflectionException
			Throw ex

		Catch ex As Exception
			msg = "Exception Occurred: " & ex.Message
			SalTrace.WriteLine("SalReflection", "LateGetEvaluator", msg, TraceLevel.Error)
			Throw New SalReflectionException(msg, ex)
		End Try

	End Function

	Public Shared Function LateSetEvaluatorArrayEle(hostObject As IVariableLookup, ByVal indexes() As Object, variableName As String, setValueObj As Object, ByVal forceToValue As Boolean) As Boolean
		' As with the getter, indexes come before the name here and after the value in
		' LateSetEvaluator.
		Return SalReflection.LateSetEvaluator(hostObject, variableName, setValueObj, indexes, forceToValue)
	End Function

	<ReflectionPermissionAttribute(SecurityAction.Demand, Flags:=(ReflectionPermissionFlag.MemberAccess Or ReflectionPermissionFlag.TypeInformation Or ReflectionPermissionFlag.ReflectionEmit Or ReflectionPermissionFlag.RestrictedMemberAccess))> _
	Public Shared Function LateSetEvaluator(ByVal hostObject As IVariableLookup, ByVal variableName As String, ByVal setValueObj As Object, ByVal indexes() As Object, ByVal forceToValue As Boolean) As Boolean

		Dim msg As String
		Dim variableLookupFld As Boolean
		Dim baseArrayFld As Boolean
		Dim setValueProcessed As Boolean
		Dim isSubclass As Boolean

		' Find the member
		Dim members As MemberInfo() = Nothing
		Dim member As MemberInfo = Nothing
		Dim fldInfo As System.Reflection.FieldInfo
		Dim propInfo As System.Reflection.PropertyInfo
		Dim expectedType As Type
		Dim itemValue As Object = Nothing

		Try
			' Unlike LateGetEvaluator, there is no lParam/wParam fallback, so a missing name
			' always throws.
			members = hostObject.GetType.GetMember(variableName, _
			 BindingFlags.Public Or BindingFlags.NonPublic Or _
			 BindingFlags.Instance Or BindingFlags.Static Or _
			 BindingFlags.FlattenHierarchy Or _
			 BindingFlags.GetProperty Or BindingFlags.GetField)

			' Check to see if anything was found
			If (Not members Is Nothing AndAlso members.Length > 0) Then
				' Found member(s)
				' Take the first one
				member = members(0)
				If (members.Length > 1) Then
					' Found more than one member with this name in this type
					' This is a error in the code gen.
					SalTrace.WriteLine("SalReflection", "LateSetEvaluator", "More than one member variable named: '" & variableName & "'.", TraceLevel.Warning)
				End If
			Else
				' Nothing was found
				msg = "Could not find member variable named: '" & variableName & "'."
				SalTrace.WriteLine("SalReflection", "LateSetEvaluator", msg, TraceLevel.Error)
				Throw New SalReflectionException(msg)
			End If

			' Get the set value to the correct type
			' Need to handle Field vs Property for the retrieval.
			fldInfo = TryCast(member, System.Reflection.FieldInfo)

			If (Not fldInfo Is Nothing) Then

				' Determine if we have a varlookupfield & are we encoding to an object type or to a value type
				expectedType = fldInfo.FieldType

				' Plain assignment happens unless the field is an IVarLookupFieldValue and
				' forceToValue is set. Without forceToValue, the wrapper field itself is
				' replaced by the value.
				If (Not SalEvaluator.IsSubclassOf(expectedType, GetType(IVarLookupFieldValue), isSubclass) OrElse Not forceToValue) Then
					' Determine if we have an array field
					If (Not SalEvaluator.IsSubclassOf(expectedType, GetType(SalBaseArray), isSubclass) OrElse indexes Is Nothing) Then
						' It is not a contained array or we are encoding/decoding where an object is the right type or its not an array element
						setValueObj = SalReflection.FixNumberTypes(expectedType, setValueObj)
						fldInfo.SetValue(hostObject, setValueObj)
						setValueProcessed = True
					Else
						baseArrayFld = True
						itemValue = fldInfo.GetValue(hostObject)
					End If
				Else
					variableLookupFld = True
					itemValue = fldInfo.GetValue(hostObject)
				End If
			Else
				' We are dealing with a property
				propInfo = TryCast(member, System.Reflection.PropertyInfo)
				If (Not propInfo Is Nothing) Then

					' Determine if we have a varlookupfield & are we encoding to an object
					expectedType = propInfo.PropertyType
					' Properties have no array-element path, and indexes are passed straight
					' to the property setter.
					If (Not SalEvaluator.IsSubclassOf(expectedType, GetType(IVarLookupFieldValue), isSubclass) OrElse Not forceToValue) Then
						' It is not a contained array or we are encoding/decoding where an object is the right type
						setValueObj = SalReflection.FixNumberTypes(expectedType, setValueObj)
						propInfo.SetValue(hostObject, setValueObj, indexes)
						setValueProcessed = True
					Else
						variableLookupFld = True
						' The wrapper property is read without indexes.
						itemValue = propInfo.GetValue(hostObject, Nothing)
					End If
				Else
					msg = "Member found for : '" & variableName & "', but it is not a Field or Property.  Contact Mellenia technical support."
					SalTrace.WriteLine("SalReflection", "LateSetEvaluator", msg, TraceLevel.Error)
					Throw New SalReflectionException(msg)
				End If
			End If

			' Need to do this after the members have been collected, just setting the value would
			' invalidate the member info if the type is being changed.  
			' You can't remove the value from inside a collection, you can only change them.
			If (variableLookupFld) Then
				' Use the SetObjectValue to set the value into the variablelookup.
				' This ensures any bindings or extra code in the variablelookup is followed.
				If (Not SalReflection._setObjectValueMethod Is Nothing) Then

					' setValueObj is passed unconverted, and any conversion is left to the
					' wrapper's SetObjectValue.
					SalReflection._setObjectValueMethod.Invoke(itemValue, New Object() {setValueObj})
					setValueProcessed = True

				Else
					msg = "MethodInfo for SetObjectValue not set. Could not perform lookup of: '" & variableName & "'.  Contact Mellenia Technical Support."
					SalTrace.WriteLine("SalReflection", "LateSetEvaluator", msg, TraceLevel.Error)
					Throw New SalReflectionException(msg)
				End If
			ElseIf (baseArrayFld) Then

				Dim containedType As Type = CType(itemValue, SalBaseArray).ArrayType
				Dim indexCount As Integer = indexes.Length
				Dim setPropInfo As System.Reflection.PropertyInfo = SalEvaluator.GetArrayItemPropertyInfo(itemValue.GetType, indexCount)

				If (Not setPropInfo Is Nothing) Then

					' Convert into SalNumberType
					setValueObj = SalReflection.FixNumberTypes(containedType, setValueObj)
					' set the item value
					setPropInfo.SetValue(itemValue, setValueObj, indexes)
					setValueProcessed = True

				Else
					msg = "Unable to find an Item property for the array reference: '" & variableName & "'.  Possible issue is that the number of array indexes exceeds the number supported."
					SalTrace.WriteLine("SalReflection", "LateSetEvaluator", msg, TraceLevel.Error)
					Throw New SalReflectionException(msg)
				End If

			End If

		Catch ex As SalReflectionException
			Throw ex

		Catch ex As Exception
			msg = "Exception Occurred: " & ex.Message
			SalTrace.WriteLine("SalReflection", "LateGetEvaluator", msg, TraceLevel.Error)
			Throw New SalReflectionException(msg, ex)
		End Try

		' Every branch above either sets setValueProcessed or throws, so this only ever
		' returns True. A failed assignment surfaces as SalReflectionException.
		Return setValueProcessed

	End Function

	Private Shared Function FixNumberTypes(ByVal refType As Type, ByVal setVal As Object) As Object
		' setVal must not be Nothing, because GetType throws here and the evaluators then
		' report it as SalReflectionException.
		Dim setType As Type = setVal.GetType
		' An exact type match is returned untouched. Types not listed below also pass through
		' unconverted, so the setter sees the original type.
		If (refType Is setType) Then
			FixNumberTypes = setVal
			Exit Function
		ElseIf (refType Is GetType(Long)) Then
			FixNumberTypes = SalNumber.ToLong(setVal)
		ElseIf (refType Is GetType(SalLong)) Then
			FixNumberTypes = SalNumber.ToSalLong(setVal)
		ElseIf (refType Is GetType(Decimal)) Then
			FixNumberTypes = SalNumber.ToDecimal(setVal)
		ElseIf (refType Is GetType(SalDecimal)) Then
			FixNumberTypes = SalNumber.ToSalDecimal(setVal)
		ElseIf (refType Is GetType(Boolean)) Then
			FixNumberTypes = SalNumber.ToBool(setVal)
		ElseIf (refType Is GetType(Integer)) Then
			FixNumberTypes = SalNumber.ToInt(setVal)
		ElseIf (refType Is GetType(SalDate)) Then
			' SalDate is built from the value through its constructor, whatever the value's
			' type.
			Dim salDt As SalDate = New SalDate(setVal)
			FixNumberTypes = salDt
		Else
			FixNumberTypes = setVal
		End If
	End Function

End Class

   Public Class RemoteConstant

       Protected Shared modTypes() As System.Type
       Protected valueInitialized As Boolean
       Protected myName As String

       Public Sub New(ByVal constantName As String)
           myName = constantName

           valueInitialized = False
       End Sub

       Shared Sub New()
           ' Types are read once per AppDomain from the entry assembly, so this requires a
           ' managed entry assembly to be present.
           modTypes = System.Reflection.Assembly.GetEntryAssembly().GetTypes()
       End Sub

       Protected Function RetrieveValue() As Object
           Dim i As Integer
           Dim fi As System.Reflection.FieldInfo

           ' myName is searched as a public field name. If no sealed type has it, Nothing is
           ' returned and valueInitialized stays False.
           For i = 0 To modTypes.GetUpperBound(0)
               ' VB Modules compile to sealed classes, so constants in Modules and NotInheritable
               ' classes are the ones searched. The first type in GetTypes order with a public
               ' field of that name wins.
               If modTypes(i).IsSealed And TypeOf modTypes(i) Is Object Then
                   fi = modTypes(i).GetField(myName)
                   If Not (fi Is Nothing) Then
                       ' Mark the value as retrieved so it doesn't come around here again
                       valueInitialized = True
                       Return fi.GetValue(fi)
                   End If
               End If
           Next
           Return Nothing
       End Function
   End Class

   Public Class RemoteStringConstant
       Inherits RemoteConstant

       Private myValue As String
       Public Sub New(ByVal constantName As String)
           MyBase.New(constantName)
       End Sub

       Public ReadOnly Property Value() As String
           Get
               ' valueInitialized is set only when a field was found. An unknown name yields
               ' Nothing here and is searched again on every read. If the conversion throws after
               ' a find, the default below is kept for good.
               If (Not Me.valueInitialized) Then
                   Try
                       myValue = CType(RetrieveValue(), String)
                   Catch
                       myValue = ""
                   End Try
               End If
               Return myValue
           End Get
       End Property
   End Class

   Public Class RemoteLongConstant
       Inherits RemoteConstant

       Private myValue As Long

       Public Sub New(ByVal constantName As String)
           MyBase.New(constantName)
       End Sub

       Public ReadOnly Property Value() As Long
           Get
               ' As for strings: a missing name gives 0 and repeats the search on each read.
               If (Not Me.valueInitialized) Then
                   Try
                       myValue = CType(RetrieveValue(), Long)
                   Catch
                       myValue = 0
                   End Try
               End If
               Return myValue
           End Get
       End Property
   End Class

   Public Class RemoteDecimalConstant
       Inherits RemoteConstant

       Private myValue As Decimal

       Public Sub New(ByVal constantName As String)
           MyBase.New(constantName)
       End Sub

       Public ReadOnly Property Value() As Decimal
           Get
               If (Not Me.valueInitialized) Then
                   Try
                       myValue = CType(RetrieveValue(), Decimal)
                   Catch
                       myValue = 0
                   End Try
               End If
               Return myValue
           End Get
       End Property
   End Class

   Public Class RemoteBooleanConstant
       Inherits RemoteConstant
       Private myValue As Boolean


       Public Sub New(ByVal constantName As String)
           MyBase.New(constantName)
       End Sub

       Public ReadOnly Property Value() As Boolean
           Get
               If (Not Me.valueInitialized) Then
                   Try
                       myValue = CType(RetrieveValue(), Boolean)
                   Catch
                       myValue = False
                   End Try
               End If
               Return myValue
           End Get
       End Property
   End Class
   Public Class RemoteDateConstant
       Inherits RemoteConstant

       Private myValue As Date


       Public Sub New(ByVal constantName As String)
           MyBase.New(constantName)
       End Sub

       Public ReadOnly Property Value() As Date
           Get
               If (Not Me.valueInitialized) Then
                   Try
                       myValue = CType(RetrieveValue(), Date)
                   Catch
                       myValue = Nothing
                   End Try
               End If
               Return myValue
           End Get
       End Property
   End Class
