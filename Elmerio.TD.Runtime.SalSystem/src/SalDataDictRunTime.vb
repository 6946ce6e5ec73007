Imports System.Collections.Generic
Imports System.Reflection
Imports System.Diagnostics
Imports System.Xml
Imports System.Security.Permissions
Imports System.Resources

''' <summary>
''' Resolves names to reflected members and caches the results. InitializeCaches must run before any
''' lookup or AddGlobal, and the rename tables must exist too (InitializeRenames or any AddRename),
''' because the lookups read them without checking.
''' </summary>
Friend Class SalDataDictRunTime
    Implements ISalDataDictionary
    Private _globalDataDictCache As Dictionary(Of String, MemberInfo)

    ''' <summary>
    ''' Cache key pairing a type with a member name. Once a key is stored in a dictionary, don't
    ''' change its properties, or its hash no longer matches its bucket.
    ''' </summary>
    Private Class DataDictCacheKey
        Private _parentType As Type
        Private _lookupName As String
        Public Sub New(ByVal containingType As Type, ByVal variableName As String)
            _parentType = containingType
            _lookupName = variableName
        End Sub


        Public Property ParentType() As Type
            Get
                Return _parentType
            End Get
            Set(ByVal value As Type)
                _parentType = value
            End Set
        End Property

        Public Property LookupName() As String
            Get
                Return _lookupName
            End Get
            Set(ByVal value As String)
                _lookupName = value
            End Set
        End Property

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If (obj Is Nothing) Then
                Return False
            End If

            ' Only an exact DataDictCacheKey matches; a derived key type never equals this one.
            If (obj.GetType() IsNot Me.GetType()) Then
                Return False
            End If

            ' Types are compared by reference, so the same name on a base type and a derived type
            ' gives two separate keys.
            If (DirectCast(obj, DataDictCacheKey).ParentType IsNot Me.ParentType) Then
                Return False
            End If
            If (DirectCast(obj, DataDictCacheKey).LookupName <> Me.LookupName) Then
                Return False
            End If

            Return True
        End Function
        Public Overrides Function GetHashCode() As Integer
            ' Throws NullReferenceException if either part is Nothing, so a key with a Nothing
            ' type or name can't be added to a dictionary.
            Return Me.ParentType.GetHashCode() Xor Me.LookupName.GetHashCode()
        End Function
    End Class
    ''' <summary>
    ''' Holds both variable and function results, keyed by the lookup type and the name after
    ''' renaming.
    ''' </summary>
    Private _classDataDictCache As Dictionary(Of DataDictCacheKey, MemberInfo)
    ''' <summary>
    ''' Keyed by the simple Type.Name without a namespace. The first type registered under a name
    ''' wins.
    ''' </summary>
    Private _classTypeDataDictCache As Dictionary(Of String, Type)
    ''' <summary>
    ''' Remembers per type whether any public field carries SalDelegationLinkAttribute, so fields
    ''' are scanned once per type.
    ''' </summary>
    Private _classHasDelegateInheritance As Dictionary(Of Type, Boolean)
    Private _globalRenames As Dictionary(Of String, String)
    Private _classRenames As Dictionary(Of DataDictCacheKey, String)
    Private _globalClasses As List(Of Type)
    Private _searchAssemblies As List(Of Assembly)
    Private _cachesInitialized As Boolean
    Private _renamesInitialized As Boolean


    ''' <summary>
    ''' If the application we're hosting in allows for modules to dynamically be loaded
    ''' as part of the application runtime, we will use this code as the mechanism for 
    ''' finding the new type information that we need.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="args"></param>
    ''' <remarks></remarks>
    Public Sub MyAssemblyLoadEventHandler(ByVal sender As Object, ByVal args As AssemblyLoadEventArgs)
        ' only worry about the new assembly if it has the VarLookupAttribute tag on it, else we don't care
        AddAssemblyInfo(args.LoadedAssembly)
    End Sub
    ''' <summary>
    ''' Only assemblies marked with VarLookupAttribute are used. Types marked GlobalModuleAttribute
    ''' join the global search list; all others are registered by simple name.
    ''' </summary>
    Private Sub AddAssemblyInfo(ByVal newAssembly As Assembly)
        Dim classType As Type
        Dim customAttrs() As Object
        Dim tableName As String = ""
        Dim assemblyAttrs() As Object = newAssembly.GetCustomAttributes(GetType(VarLookupAttribute), True)

        If Not IsNothing(assemblyAttrs) AndAlso _
            assemblyAttrs.Length > 0 Then
            ' Added before the type scan, so the assembly stays in the search list even if
            ' GetTypes fails.
            _searchAssemblies.Add(newAssembly)

            Try
                ' If GetTypes throws, the outer catch logs it and no type from this assembly is
                ' registered.
                Dim types As Type() = newAssembly.GetTypes()

                'check the module attributes of every type in the new 
                For i = 0 To types.Length - 1
                    classType = types(i)
                    customAttrs = classType.GetCustomAttributes(GetType(GlobalModuleAttribute), True)
                    If (Not IsNothing(customAttrs)) AndAlso (customAttrs.Length > 0) Then
                        _globalClasses.Add(classType)
                    Else
                        Try
                            If Not _classTypeDataDictCache.ContainsKey(classType.Name) Then
                                _classTypeDataDictCache.Add(classType.Name, classType)
                            End If
                        Catch ex As Exception
                            SalTrace.WriteLine("SalDataDictionary", "AddAssemblyInfo", "Failure in add to Class Cache" + ex.Message, Diagnostics.TraceLevel.Error)
                        End Try
                    End If
                Next i

            Catch ex As Exception
                SalTrace.WriteLine("SalDataDictionary", "AddAssemblyInfo", "Failure in Class Cache Loop" + ex.Message, Diagnostics.TraceLevel.Error)
            End Try

            ' tell the associated RenamingTable about the new assembly
            If FindRenamingTable(newAssembly, tableName) Then
                LoadRenamingTableFromXML(newAssembly, tableName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Scans the assemblies already loaded, then subscribes to later loads. A repeated call keeps a
    ''' single AssemblyLoad handler for this instance.
    ''' </summary>
    Private Sub InitializeCurrentTypeInfo()
        ' pre scan all executing assemblies for variable and global namespace information
        For Each newAssembly As Assembly In My.Application.Info.LoadedAssemblies
            AddAssemblyInfo(newAssembly)
        Next newAssembly


        ' as AppDomains get modules appended to the list of available modules, the type
        ' information should be added to the search list here as it becomes available
        RemoveHandler AppDomain.CurrentDomain.AssemblyLoad, AddressOf MyAssemblyLoadEventHandler
        AddHandler AppDomain.CurrentDomain.AssemblyLoad, AddressOf MyAssemblyLoadEventHandler
    End Sub

    ''' <summary>
    ''' Replaces both rename tables, so all earlier renames are discarded.
    ''' </summary>
    Public Sub InitializeRenames() Implements ISalDataDictionary.InitializeRenames
        _renamesInitialized = True
        _globalRenames = New Dictionary(Of String, String)
        _classRenames = New Dictionary(Of DataDictCacheKey, String)
    End Sub

    ''' <summary>
    ''' Resets every cache and rescans the loaded assemblies. Results cached earlier, including
    ''' misses, are lost.
    ''' </summary>
    Public Sub InitializeCaches() Implements ISalDataDictionary.InitializeCaches
        _cachesInitialized = True
        _globalDataDictCache = New Dictionary(Of String, MemberInfo)
        _classDataDictCache = New Dictionary(Of DataDictCacheKey, MemberInfo)
        _searchAssemblies = New List(Of Assembly)
        _globalClasses = New List(Of Type)
        _classTypeDataDictCache = New Dictionary(Of String, Type)
        _classHasDelegateInheritance = New Dictionary(Of Type, Boolean)

        InitializeCurrentTypeInfo()
    End Sub

    Private Function FindRenamingTable(ByVal newAssembly As Assembly, ByRef renamingTableXML As String) As Boolean
        Dim renameMgr As ResourceManager

        Dim returnValue As Boolean = False

        Return returnValue
    End Function

    Private Sub LoadRenamingTableFromXML(ByVal newAssembly As Assembly, ByVal renamingTableXML As String)
        Dim className As String = ""
        Dim classType As Type
        Dim removeItem As XmlElement
        Dim columnItem As XmlElement
        Dim origName As String = ""
        Dim newName As String = ""

        Try
            'The XML tree looks like the following:
            '<renamingTable>
            '  <rename>
            '    <className>dw_basic_2</className>
            '    <origItemName>cb_close</origItemName>
            '    <newItemName>pb_close</newItemName>
            '  </rename>
            '               .
            '               .
            '               .
            '</renamingTable>
            Dim document As New XmlDocument
            Dim documentElement As XmlElement
            ' No resolver, so external DTDs and entities in the table are never fetched.
            document.XmlResolver = Nothing
            document.LoadXml(renamingTableXML)
            If document.HasChildNodes Then
                documentElement = document.DocumentElement
                For Each removeItem In documentElement.ChildNodes
                    ' Reset per entry so values from the previous entry don't carry into one that
                    ' omits an element.
                    className = ""
                    origName = ""
                    newName = ""
                    For Each columnItem In removeItem.ChildNodes
                        Select Case columnItem.Name
                            Case "className"
                                className = columnItem.InnerText
                            Case "origItemName"
                                origName = columnItem.InnerText
                            Case "newItemName"
                                newName = columnItem.InnerText
                            Case Else
                                ' not interested in any other attributes
                        End Select
                    Next
                    ' An entry without a class name becomes a global rename.
                    If className = "" Then
                        AddRename(origName, newName)
                    Else
                        Try
                            ' The class must sit in a namespace equal to the assembly's simple
                            ' name. For example, assembly App with className dw_basic_2 looks up
                            ' App.dw_basic_2. An entry that fails here, including a duplicate, is
                            ' dropped alone.
                            classType = newAssembly.GetType(newAssembly.GetName().Name + "." + className)
                            AddRename(classType, origName, newName)
                        Catch ex As Exception
                        End Try
                    End If
                Next
            End If
        Catch ex As Exception
            SalTrace.WriteLine("SalDataDictionary", "LoadRenamingTableFromXML", "Failure loading renaming table" + ex.Message, Diagnostics.TraceLevel.Error)
        End Try
    End Sub

    Public Sub AddRename(ByVal originalName As String, ByVal newName As String) Implements ISalDataDictionary.AddRename
        If Not _renamesInitialized Then
            ' if rename cache hasn't been created yet, create it with a reasonable initial size
            ' renamed items should be relatively small compared to the total number of variables
            ' in an app which the dictionary initial will normally be configured for
            InitializeRenames()
        End If

        ' Dictionary.Add throws on a duplicate original name, so an existing rename is never
        ' overwritten.
        _globalRenames.Add(originalName, newName)
    End Sub

    Public Sub AddRename(ByVal containingType As Type, ByVal originalName As String, ByVal newName As String) Implements ISalDataDictionary.AddRename
        If Not _renamesInitialized Then
            ' if rename cache hasn't been created yet, create it with a reasonable initial size
            ' renamed items should be relatively small compared to the total number of variables
            ' in an app which the dictionary initial will normally be configured for
            InitializeRenames()
        End If

        ' Throws on a duplicate type and name pair, or on a Nothing type (via the key's hash).
        _classRenames.Add(new DataDictCacheKey(containingType, originalName), newName)
    End Sub

    Public Sub AddGlobal(ByVal variableName As String, ByVal memInfo As MemberInfo) Implements ISalDataDictionary.AddGlobal
        Try
            ' An existing entry for the name is kept; a second registration does not replace it.
            ' This includes a Nothing entry left by a failed global function lookup.
            If _globalDataDictCache.ContainsKey(variableName)=False Then
                _globalDataDictCache.Add(variableName, memInfo)
            End If
        Catch ex As ArgumentException
            ' if the variable is already in the dictionary, but a new version needs to be added
            ' due to renaming, the cache should be updated with the new version which implies
            ' first removing the old version, and then adding the new 
            _globalDataDictCache.Remove(variableName)
            _globalDataDictCache.Add(variableName, memInfo)
        End Try
    End Sub

    Private Function ISalDataDictionary_LookupVariable(ByVal lookupContext As System.Type, ByVal variableName As String, ByRef memInfo As System.Reflection.MemberInfo, ByRef dataType As System.Type, ByRef isStatic As Boolean) As Boolean Implements ISalDataDictionary.LookupVariable
        ' Passes the lookup type as the rename class and no step list, so delegated inheritance is
        ' never followed from here.
        Return LookupVariable(lookupContext, variableName, memInfo, dataType, isStatic, lookupContext, Nothing)
    End Function

    Private Function ISalDataDictionary_LookupFunction(ByVal lookupContext As System.Type, ByVal functionName As String, ByRef memInfo As System.Reflection.MemberInfo, ByRef dataType As System.Type, ByRef isStatic As Boolean) As Boolean Implements ISalDataDictionary.LookupFunction
        ' The lookup type also serves as the class whose renames apply.
        Return LookupFunction(lookupContext, functionName, memInfo, dataType, isStatic, lookupContext)
    End Function

    <ReflectionPermission(SecurityAction.Demand, Flags:=ReflectionPermissionFlag.ReflectionEmit Or ReflectionPermissionFlag.MemberAccess Or ReflectionPermissionFlag.TypeInformation Or ReflectionPermissionFlag.RestrictedMemberAccess)> _
    Private Function LookupVariable(ByVal lookupContext As System.Type, ByVal variableName As String, ByRef memInfo As System.Reflection.MemberInfo, ByRef dataType As System.Type, ByRef isStatic As Boolean, ByVal baseClassName As System.Type, ByVal delegateEvalOps As List(Of EvalOp)) As Boolean Implements ISalDataDictionary.LookupVariable
        Dim cacheKey As DataDictCacheKey
        Dim hasDelegateInheritance As Boolean
        Dim firstLookupFailure As Boolean
        Dim lookupItem As String = String.Empty
        Dim lookupFound As Boolean
        Dim memInfoAr() As MemberInfo
        ' Renames are looked up under baseClassName, but the cache key below uses lookupContext
        ' with the renamed name.
        If Not _classRenames.TryGetValue(New DataDictCacheKey(baseClassName, variableName), lookupItem) Then
            lookupItem = variableName
        End If

        cacheKey = New DataDictCacheKey(lookupContext, lookupItem)
        If Not _classDataDictCache.TryGetValue(cacheKey, memInfo) Then
            ' if not in the cache, try to lookup the item now
            memInfo = Nothing
            firstLookupFailure = True
        End If

        ' Functions share this cache under the same type and name. A MethodInfo cached by
        ' LookupFunction counts as a miss here, and because the key exists, no search is made.
        If (Not (memInfo Is Nothing)) AndAlso (Not TypeOf memInfo Is MethodInfo) Then
            ' variable lookup should not resolve to method, only global variable can be lated bound to a method in Functions class
            GetTypeAndStatic(memInfo, dataType, isStatic)
            lookupFound = True
        Else
            If Not firstLookupFailure Then
                ' we previously looked up this variable and failed to find it in the lookup
                lookupFound = False
            Else
                ' if we haven't looked up this variable before and didn't previously find it in the cache
                ' we need to search for it manually
                memInfoAr = lookupContext.GetMember(lookupItem, MemberTypes.Field Or MemberTypes.Property, BindingFlags.Static Or BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.FlattenHierarchy Or BindingFlags.NonPublic Or BindingFlags.GetProperty Or BindingFlags.GetField)
                If (Not (memInfoAr Is Nothing)) And (memInfoAr.GetLength(0) > 0) Then
                    ' The key can't already exist here, since reaching this branch means
                    ' TryGetValue failed. Misses are not cached, so an unknown name is searched
                    ' again on every call.
                    _classDataDictCache.Add(cacheKey, memInfoAr(0))
                    memInfo = memInfoAr(0)
                    GetTypeAndStatic(memInfo, dataType, isStatic)
                    lookupFound = True
                Else
                    ' since we didn't find the item, check to see if class has inheritance functionality
                    ' so we can try looking up the field in the intermediate class
                    If (delegateEvalOps IsNot Nothing) Then
                        hasDelegateInheritance = False
                        If Not _classHasDelegateInheritance.TryGetValue(lookupContext, hasDelegateInheritance) Then
                            hasDelegateInheritance = AnalyzeClassForDelegateInheritance(lookupContext)
                            _classHasDelegateInheritance.Add(lookupContext, hasDelegateInheritance)
                        End If

                        If hasDelegateInheritance Then
                            ' if it does, try to look up the variable again in the intermediate class
                            If LookupVariableViaDelegte(lookupContext, lookupItem, memInfo, delegateEvalOps) Then
                                GetTypeAndStatic(memInfo, dataType, isStatic)
                                lookupFound = True
                            Else
                            End If
                        Else
                            ' do nothing
                        End If
                    Else
                    End If
                End If
            End If
        End If

        Return lookupFound
    End Function
    Private Function AnalyzeClassForDelegateInheritance(ByVal lookupContext As Type) As Boolean
        ' GetFields() without flags returns only public fields, so non-public delegation links are
        ' never seen.
        Dim fields() As FieldInfo = lookupContext.GetFields()
        For Each field As FieldInfo In fields
            If field.GetCustomAttributes(GetType(SalDelegationLinkAttribute), True).Count > 0 Then
                Return True
            End If
        Next

        Return False
    End Function
    ''' <summary>
    ''' Checks one level only: the first linked field whose type has the member wins. On success,
    ''' one EvalOpLoadField for that field is appended to the caller's list.
    ''' </summary>
    Private Function LookupVariableViaDelegte(ByVal lookupContext As Type, ByVal variableName As String, ByRef memInfo As MemberInfo, ByVal delegateSteps As List(Of EvalOp)) As Boolean
        Dim processFields() As FieldInfo = lookupContext.GetFields()
        Dim memInfoAr() As MemberInfo
        For Each field As FieldInfo In processFields
            If field.GetCustomAttributes(GetType(SalDelegationLinkAttribute), True).Count > 0 Then
                memInfoAr = field.FieldType.GetMember(variableName, MemberTypes.Field Or MemberTypes.Property, BindingFlags.Static Or BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.FlattenHierarchy Or BindingFlags.NonPublic Or BindingFlags.GetProperty Or BindingFlags.GetField)
                If (Not (memInfoAr Is Nothing)) AndAlso (memInfoAr.Count > 0) Then
                    delegateSteps.Add(New EvalOpLoadField(field, False, Nothing, Nothing))
                    memInfo = memInfoAr(0)
                    Return True
                End If
            End If
        Next

        Return False
    End Function


    <ReflectionPermission(SecurityAction.Demand, Flags:=ReflectionPermissionFlag.ReflectionEmit Or ReflectionPermissionFlag.MemberAccess Or ReflectionPermissionFlag.TypeInformation Or ReflectionPermissionFlag.RestrictedMemberAccess)> _
    Private Function LookupFunction(ByVal lookupContext As System.Type, ByVal functionName As String, ByRef memInfo As System.Reflection.MemberInfo, ByRef dataType As System.Type, ByRef isStatic As Boolean, ByVal baseClass As System.Type) As Boolean Implements ISalDataDictionary.LookupFunction
        Dim cacheKey As DataDictCacheKey
        Dim firstLookupFailure As Boolean
        Dim lookupItem As String = String.Empty
        Dim lookupFound As Boolean
        Dim memInfoAr() As MemberInfo
        If Not _classRenames.TryGetValue(New DataDictCacheKey(baseClass, functionName), lookupItem) Then
            lookupItem = functionName
        End If

        cacheKey = New DataDictCacheKey(lookupContext, lookupItem)
        If Not _classDataDictCache.TryGetValue(cacheKey, memInfo) Then
            ' if not in the cache, try to lookup the item now
            memInfo = Nothing
            firstLookupFailure = True
        End If

        ' A hit may be a field or property cached under the same key by LookupVariable, and it is
        ' returned as is.
        If Not (memInfo Is Nothing) Then
            GetTypeAndStatic(memInfo, dataType, isStatic)
            lookupFound = True
        Else
            If Not firstLookupFailure Then
                ' we previously looked up this function and failed to find it in the lookup
                lookupFound = False
            Else
                ' if we haven't looked up this variable before and didn't previously find it in the cache
                ' we need to search for it manually
                memInfoAr = lookupContext.GetMember(lookupItem, MemberTypes.Method, BindingFlags.Static Or BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.FlattenHierarchy Or BindingFlags.NonPublic)
                If (Not (memInfoAr Is Nothing)) And (memInfoAr.GetLength(0) > 0) Then
                    _classDataDictCache.Add(cacheKey, memInfoAr(0))
                    memInfo = memInfoAr(0)
                    GetTypeAndStatic(memInfo, dataType, isStatic)
                    lookupFound = True
                Else
                End If

            End If
        End If

        Return lookupFound
    End Function

    <ReflectionPermission(SecurityAction.Demand, Flags:=ReflectionPermissionFlag.ReflectionEmit Or ReflectionPermissionFlag.MemberAccess Or ReflectionPermissionFlag.TypeInformation Or ReflectionPermissionFlag.RestrictedMemberAccess)> _
   Private Function ISalDataDictionary_LookupVariable(ByVal variableName As String, ByRef memInfo As System.Reflection.MemberInfo, ByRef dataType As System.Type, ByRef isStatic As Boolean) As Boolean Implements ISalDataDictionary.LookupVariable
        Dim firstLookupFailure As Boolean
        Dim lookupFound As Boolean
        Dim lookupItem As String = String.Empty
        Dim memInfoAr() As MemberInfo
        Dim classType As Type
        ' Global renames are keyed by name alone, with no class.
        If Not _globalRenames.TryGetValue(variableName, lookupItem) Then
            lookupItem = variableName
        End If

        If Not _globalDataDictCache.TryGetValue(lookupItem, memInfo) OrElse memInfo Is Nothing Then
            ' if not in the cache, try to lookup the item now
            memInfo = Nothing
            firstLookupFailure = True
        End If

        ' A Nothing entry left by a failed global function lookup is not a previous miss here,
        ' so the field search still runs for that name.
        If (Not (memInfo Is Nothing)) AndAlso (Not TypeOf memInfo Is MethodInfo) Then
            ' variable lookup should not resolve to method, only global variable can be lated bound to a method in Functions class
            GetTypeAndStatic(memInfo, dataType, isStatic)
            lookupFound = True
        Else
            If Not firstLookupFailure Then
                ' we previously looked up this variable and failed to find it in the lookup
                lookupFound = False
            Else
                ' if we haven't looked up this variable before and didn't previously find it in the cache
                ' we need to search for it manually
                For Each classType In _globalClasses
                    memInfoAr = classType.GetMember(lookupItem, MemberTypes.Field, BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.GetField)
                    If (Not (memInfoAr Is Nothing)) And (memInfoAr.GetLength(0) > 0) Then
                        If Not _globalDataDictCache.ContainsKey(lookupItem) Then
                            _globalDataDictCache.Add(lookupItem, memInfoAr(0))
                        End If
                        memInfo = memInfoAr(0)
                        GetTypeAndStatic(memInfo, dataType, isStatic)
                        lookupFound = True
                        Exit For
                    End If
                Next
            End If
        End If

        Return lookupFound
    End Function

    <ReflectionPermission(SecurityAction.Demand, Flags:=ReflectionPermissionFlag.ReflectionEmit Or ReflectionPermissionFlag.MemberAccess Or ReflectionPermissionFlag.TypeInformation Or ReflectionPermissionFlag.RestrictedMemberAccess)> _
    Public Function LookupFunction(ByVal functionName As String, ByRef memInfo As System.Reflection.MemberInfo, ByRef dataType As System.Type, ByRef isStatic As Boolean) As Boolean Implements ISalDataDictionary.LookupFunction
        Dim firstLookupFailure As Boolean
        Dim lookupFound As Boolean
        Dim lookupItem As String = String.Empty
        Dim memInfoAr() As MemberInfo
        Dim classType As Type
        If Not _globalRenames.TryGetValue(functionName, lookupItem) Then
            lookupItem = functionName
        End If

        If Not _globalDataDictCache.TryGetValue(lookupItem, memInfo) Then
            ' if not in the cache, try to lookup the item now
            memInfo = Nothing
            firstLookupFailure = True
        End If

        If Not (memInfo Is Nothing) Then
            GetTypeAndStatic(memInfo, dataType, isStatic)
            lookupFound = True
        Else
            If Not firstLookupFailure Then
                ' we previously looked up this variable and failed to find it in the lookup
                lookupFound = False
            Else
                ' if we haven't looked up this variable before and didn't previously find it in the cache
                ' we need to search for it manually
                For Each classType In _globalClasses
                    ' Static methods only. With overloads, the first found is used.
                    memInfoAr = classType.GetMember(lookupItem, MemberTypes.Method, BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic)
                    If (Not (memInfoAr Is Nothing)) And (memInfoAr.GetLength(0) > 0) Then
                        _globalDataDictCache.Add(lookupItem, memInfoAr(0))
                        memInfo = memInfoAr(0)
                        GetTypeAndStatic(memInfo, dataType, isStatic)
                        lookupFound = True
                        Exit For
                    End If
                Next

                If lookupFound Then
                    ' if we can successfully look up the variable, we can store it into the cache table
                    ' else store nothing into the cache so we don't need to try to look this up again
                Else
                    ' Stores Nothing so later failures skip reflection. Since AddGlobal keeps
                    ' existing entries, a later AddGlobal of this name has no effect.
                    _globalDataDictCache.Add(lookupItem, Nothing)
                End If
            End If
        End If

        Return lookupFound
    End Function

    Private Sub GetTypeAndStatic(ByVal memInfo As MemberInfo, ByRef dataType As Type, ByRef isStatic As Boolean)
        Dim fInfo As FieldInfo
        Dim pInfo As PropertyInfo
        Dim mInfo As MethodInfo
        fInfo = TryCast(memInfo, FieldInfo)
        If (Not (fInfo Is Nothing)) Then
            dataType = fInfo.FieldType
            isStatic = fInfo.IsStatic
        Else
            pInfo = TryCast(memInfo, PropertyInfo)
            If (Not (pInfo Is Nothing)) Then
                dataType = pInfo.PropertyType
                ' Properties are always reported as instance members, even ones with static
                ' accessors.
                isStatic = False
            Else
                ' For members that are not fields, properties or methods, dataType and isStatic
                ' are left unchanged.
                mInfo = TryCast(memInfo, MethodInfo)
                If (Not (memInfo Is Nothing)) Then
                    dataType = mInfo.ReturnType
                    isStatic = mInfo.IsStatic
                End If
            End If
        End If
    End Sub

    Private Function ISalDataDictionary_LookupClassName(ByVal className As String, ByRef classType As System.Type) As Boolean Implements ISalDataDictionary.LookupClassName
        Dim classTypeInfo As Type

        ' Reads only the cache filled at assembly scan; nothing is searched here. Names match
        ' Type.Name exactly, case-sensitive.
        If Not _classTypeDataDictCache.TryGetValue(className, classTypeInfo) Then
            ' if not in the cache, try to lookup the item now
            classTypeInfo = Nothing
            Return False
        End If

        If Not (classTypeInfo Is Nothing) Then
            ' classType is set only on success; on failure it keeps the caller's value.
            classType = classTypeInfo
            Return True
        Else
            classTypeInfo = Nothing
            Return False
        End If
    End Function
End Class
