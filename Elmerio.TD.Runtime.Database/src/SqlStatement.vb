Imports System.Data
Imports System.Data.Common
Imports System.Reflection
Imports System.Reflection.Emit

''' <summary>
''' One SQL statement of a SAL program. Prepare parses the text with SqlParser into the provider's
''' SQL, its :bind variables and its INTO variables, and builds the command. Before each execution
''' the bind variables are read from the SAL context through SalEvaluator and become the command's
''' parameters; on each fetch the row's columns are written into the INTO variables.
''' </summary>
Public Class SqlStatement

    ''' <summary>
    ''' The parser yields Query, DML, DDL, Transact, Procedure and PLSQL; Prepare maps them to the
    ''' kinds SqlHandle executes. The SQL_ and tt kinds are set by the window classes.
    ''' </summary>
    Public Enum SQLType
        Query
        DML
        DDL
        Transact
        Procedure
        PLSQL
        GridQuery
        GridQueryMixed
        CursorDeclare
        [Select]
        odrSelect
        Insert
        Update
        [Function]
        SQL_SQLTable
        SQL_GridSelect
        SQL_INSERTFETCH
        SQL_SELECT
        ttSqlList
    End Enum

    Private mySql As String = String.Empty
    Private myUseDynamicBinding As Boolean
    Private myType As SQLType
    Private myParsedType As SQLType
    Private myIsParsed As Boolean
    Private myIsMerge As Boolean
    Private myParsedSql As String = String.Empty
    Private myBinds As New List(Of String)
    Private myIntos As New List(Of String)
    Private myParamNames As New List(Of String)
    Private myIntoColumns As String = String.Empty
    Private myProviderType As ProviderType
    Private myImpl As ADOImplementation
    Private myDbCommand As IDbCommand
    Private myTimeOut As Integer = SqlHandle.DEFAULT_TIMEOUT
    Private myContext As SalContext
    Private myBindContext As SalContext
    Private myBindDelegate As GetDataArrayDelegate
    Private myIntoContext As SalContext
    Private myIntoDelegate As IntoBindDelegate
    Private myOutputDelegate As IntoBindDelegate
    Private myCurrentRow As DataRow

    Public Sub New()
    End Sub

    Public Sub New(ByVal useDynamicBinding As Boolean)
        myUseDynamicBinding = useDynamicBinding
    End Sub

    Public Sub New(ByVal useDynamicBinding As Boolean, ByVal sqlText As String)
        Me.New(useDynamicBinding)
        SQLStatement = sqlText
    End Sub

#Region "Properties"

    ''' <summary>
    ''' The SAL text. Setting it drops the parse, so the next Prepare parses the new text; the
    ''' command of a prepared statement keeps its text.
    ''' </summary>
    Public Property SQLStatement() As String
        Get
            Return mySql
        End Get
        Set(ByVal value As String)
            mySql = If(value, String.Empty)
            myIsParsed = False
        End Set
    End Property

    ''' <summary>
    ''' The kind of statement SqlHandle executes. Reading it before Prepare parses the text, and a
    ''' prepared statement keeps its kind when its text is changed; Prepare sets it from the parse.
    ''' </summary>
    Public Property Type() As SQLType
        Get
            If Not myIsParsed AndAlso myDbCommand Is Nothing Then Parse()
            Return myType
        End Get
        Set(ByVal value As SQLType)
            myType = value
        End Set
    End Property

    Public Property DbCommand() As IDbCommand
        Get
            Return myDbCommand
        End Get
        Set(ByVal value As IDbCommand)
            myDbCommand = value
        End Set
    End Property

    ''' <summary>
    ''' Joins the command to a connection; a statement prepared without a provider adapter (remote
    ''' connections) gets its command from the connection here.
    ''' </summary>
    Public Property Connection() As IDbConnection
        Get
            If myDbCommand Is Nothing Then Return Nothing
            Return myDbCommand.Connection
        End Get
        Set(ByVal value As IDbConnection)
            If myDbCommand Is Nothing AndAlso value IsNot Nothing Then
                myDbCommand = value.CreateCommand()
                myDbCommand.CommandText = myParsedSql
                myDbCommand.CommandTimeout = myTimeOut
            End If
            If myDbCommand IsNot Nothing Then myDbCommand.Connection = value
        End Set
    End Property

    Public Property CurrentDataReader As IDataReader

    ''' <summary>
    ''' The fetched row. Setting it writes the row's columns into the INTO variables of the
    ''' context SetupIntoDelegate was given.
    ''' </summary>
    Public Property CurrentRow() As DataRow
        Get
            Return myCurrentRow
        End Get
        Set(ByVal value As DataRow)
            myCurrentRow = value
            If value IsNot Nothing AndAlso myIntoDelegate IsNot Nothing Then
                myIntoDelegate(myIntoContext.CodeContext, myIntoContext.hWndItem, Me)
            End If
        End Set
    End Property

    Public ReadOnly Property IsMerge() As Boolean
        Get
            Return myIsMerge
        End Get
    End Property

    Public Property ExecuteSPAsText As Boolean
    Public Property FunctionCall As Boolean
    Public Property IntoWereRegen As Boolean
    Public Property InvariantName As String
    Public Property IsExecuted As Boolean
    Public Property ParseSPArgs As Boolean

    Public Property ProviderType() As ProviderType
        Get
            Return myProviderType
        End Get
        Set(ByVal value As ProviderType)
            If value <> myProviderType Then myIsParsed = False
            myProviderType = value
        End Set
    End Property

    Public Property UseDynamicBinding() As Boolean
        Get
            Return myUseDynamicBinding
        End Get
        Set(ByVal value As Boolean)
            myUseDynamicBinding = value
        End Set
    End Property

    Public Property TimeOut() As Integer
        Get
            Return myTimeOut
        End Get
        Set(ByVal value As Integer)
            myTimeOut = value
            If myDbCommand IsNot Nothing Then myDbCommand.CommandTimeout = value
        End Set
    End Property

    Public ReadOnly Property NumParams() As Integer
        Get
            If myDbCommand Is Nothing Then Return 0
            Return myDbCommand.Parameters.Count
        End Get
    End Property

    Public ReadOnly Property NumIntos() As Integer
        Get
            Return myIntos.Count
        End Get
    End Property

    ''' <summary>
    ''' True when a parameter of the command comes back from the server, so that
    ''' FireGetParameters has values to write into the bind variables.
    ''' </summary>
    Public ReadOnly Property SupportsOutputParameters() As Boolean
        Get
            If myDbCommand Is Nothing Then Return False
            For Each param As IDataParameter In myDbCommand.Parameters
                If param.Direction <> ParameterDirection.Input Then Return True
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The INTO columns as a comma list; unless a caller sets it, the INTO variable names.
    ''' </summary>
    Public Property IntoColumns() As String
        Get
            If myIntoColumns = String.Empty Then Return String.Join(",", myIntos)
            Return myIntoColumns
        End Get
        Set(ByVal value As String)
            myIntoColumns = If(value, String.Empty)
        End Set
    End Property

    Public Property IntoColumnList(ByVal index As Integer) As String
        Get
            Return IntoColumns.Split(","c)(index)
        End Get
        Set(ByVal value As String)
            Dim columns() As String = IntoColumns.Split(","c)
            columns(index) = value
            myIntoColumns = String.Join(",", columns)
        End Set
    End Property

    Public Shared ReadOnly Property EmptyQuery() As SqlStatement
        Get
            Return New SqlStatement(True, String.Empty)
        End Get
    End Property

#End Region

#Region "Preparing"

    Public Sub ResetSQLStatement(ByVal sqlText As String)
        SQLStatement = sqlText
    End Sub

    ''' <summary>
    ''' Parses the text for the current provider and builds the command through the adapter.
    ''' </summary>
    Public Sub Prepare(ByVal impl As ADOImplementation)
        myImpl = impl
        Parse()
        ClearCommand()
        If impl IsNot Nothing Then
            myDbCommand = impl.GetCommand()
            myDbCommand.CommandText = myParsedSql
            myDbCommand.CommandTimeout = myTimeOut
        End If
    End Sub

    Private Sub Parse()
        Dim intoVars As StringArray = Nothing
        Dim bindVars As StringArray = Nothing
        Dim paramNames As StringArray = Nothing
        Dim parser As New SqlParser
        myParsedType = SQLType.Procedure
        parser.Parse(mySql, myProviderType, intoVars, bindVars, paramNames, myParsedSql, myParsedType)
        myIsMerge = parser.IsMerge
        myIntos = ToList(intoVars)
        myBinds = ToList(bindVars)
        myParamNames = ToList(paramNames)
        myIsParsed = True
        myType = ExecutionType(myParsedType)
    End Sub

    ''' <summary>
    ''' Queries are read into a table so that every fetch direction works; PL/SQL blocks run as
    ''' procedures and a function call keeps its return value.
    ''' </summary>
    Private Function ExecutionType(ByVal parsedType As SQLType) As SQLType
        Select Case parsedType
            Case SQLType.Query
                Return SQLType.CursorDeclare
            Case SQLType.DML
                If GetFirstWord(mySql).ToUpper = "INSERT" Then Return SQLType.Insert
                Return SQLType.Update
            Case SQLType.PLSQL, SQLType.Procedure
                Return SQLType.Procedure
            Case Else
                Return parsedType
        End Select
    End Function

    Private Shared Function ToList(ByVal names As StringArray) As List(Of String)
        Dim result As New List(Of String)
        If names IsNot Nothing Then
            For i As Integer = 0 To names.Count - 1
                result.Add(names(i))
            Next
        End If
        Return result
    End Function

    Public Shared Function GetFirstWord(ByVal text As String) As String
        Dim trimmed As String = If(text, String.Empty).Trim()
        Dim ends As Integer = trimmed.IndexOfAny(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf, "("c})
        If ends < 0 Then Return trimmed
        Return trimmed.Substring(0, ends)
    End Function

    ''' <summary>
    ''' A bare procedure name goes to SQL Server as a stored procedure; anything else stays text.
    ''' </summary>
    Public Sub PrepForSqlServer()
        If myDbCommand Is Nothing OrElse ExecuteSPAsText OrElse Type <> SQLType.Procedure Then Return
        If GetFirstWord(myDbCommand.CommandText) = myDbCommand.CommandText.Trim() Then
            myDbCommand.CommandType = CommandType.StoredProcedure
        End If
    End Sub

    Public Sub ClearCommand()
        If myDbCommand IsNot Nothing Then myDbCommand.Dispose()
        myDbCommand = Nothing
        IsExecuted = False
        myBindDelegate = Nothing
        myIntoDelegate = Nothing
        myOutputDelegate = Nothing
        myCurrentRow = Nothing
    End Sub

    ''' <summary>
    ''' Replaces the INTO variables with those of a list such as ":a, :b".
    ''' </summary>
    Public Sub ReplaceIntos(ByVal intoList As String)
        Dim intoVars As StringArray = Nothing
        If Not String.IsNullOrEmpty(intoList) Then
            Dim parser As New SqlParser
            parser.ParseIntosOnly(intoList, intoVars)
        End If
        myIntos = ToList(intoVars)
        myIntoDelegate = Nothing
    End Sub

    Public Sub RegenIntos(ByVal intoList As String)
        ReplaceIntos(intoList)
    End Sub

#End Region

#Region "Contexts and binding"

    ''' <summary>
    ''' Sets the context bind and INTO variables are looked up in when a call gives none.
    ''' </summary>
    Public Function VarSetup(ByVal hContext As SalContext) As Boolean
        myContext = hContext
        myBindDelegate = Nothing
        myIntoDelegate = Nothing
        myOutputDelegate = Nothing
        Return True
    End Function

    Public Function ContextClear(ByVal hContext As SalContext) As Boolean
        Return VarSetup(Nothing)
    End Function

    Private Function ContextOf(ByVal hContext As SalContext) As SalContext
        If hContext IsNot Nothing Then Return hContext
        Return myContext
    End Function

    Public Sub DeriveParameters(ByRef parametersWereSet As Boolean)
        If myImpl Is Nothing OrElse myDbCommand Is Nothing OrElse ParseSPArgs Then Return
        If myDbCommand.CommandType = CommandType.StoredProcedure Then
            myImpl.DeriveParameters(myDbCommand, parametersWereSet, myParsedType)
        End If
    End Sub

    ''' <summary>
    ''' Builds the method that reads the bind variables from the context; objBind tells whether
    ''' there is one.
    ''' </summary>
    Public Sub SetupBindDelegate(ByVal hContext As SalContext, ByRef objBind As Boolean)
        Dim ctx As SalContext = ContextOf(hContext)
        objBind = False
        If myBinds.Count = 0 OrElse ctx Is Nothing Then Return
        If myBindDelegate Is Nothing OrElse Not ctx.Equals(myBindContext) Then
            myBindDelegate = SalEvaluator.BuildGetDataArrayDelegate(myBinds.ToArray(), ctx, ctx.cxtModule)
            myBindContext = ctx
            myOutputDelegate = Nothing
        End If
        objBind = myBindDelegate IsNot Nothing
    End Sub

    ''' <summary>
    ''' Reads the bind variables and sets them as the command's parameters, typed through the
    ''' provider adapter.
    ''' </summary>
    Public Sub SetMyBinds()
        If myBindDelegate Is Nothing OrElse myDbCommand Is Nothing Then Return
        Dim values(myBinds.Count - 1) As Object
        myBindDelegate(myBindContext.CodeContext, myBindContext.hWndItem, values)

        For i As Integer = 0 To values.Length - 1
            Dim salParam As New SalParameter
            StoreParameter(salParam, myParamNames(i), values(i))
            salParam.InvariantName = InvariantName
            salParam.ProviderType = myProviderType

            Dim param As IDataParameter
            If myImpl Is Nothing Then
                param = RemoteParameter(i)
            Else
                param = myImpl.PrepareParameter(i + 1, salParam.Name, AdapterType(salParam.OriginalDatatype), salParam.Size, salParam.ADODatatype, salParam.ProviderParamType, myDbCommand, myParsedType, FunctionCall)
            End If
            param.Value = If(salParam.Value, DBNull.Value)

            If myImpl IsNot Nothing Then
                Dim size As Integer = salParam.Size
                If TypeOf values(i) Is String AndAlso CStr(values(i)).Length > CType(param, IDbDataParameter).Size Then
                    size = CStr(values(i)).Length
                    myImpl.SafeChangeParamSize(param, size)
                End If
                If TypeOf values(i) Is SalDate Then
                    Dim dateValue As SalDate = CType(values(i), SalDate)
                    myImpl.TweakDateParam(param, dateValue, salParam.ProviderParamType, dateValue.IsNull, SalConnection.UseRemoteConnections)
                End If
            End If
        Next
    End Sub

    Private Function RemoteParameter(ByVal index As Integer) As IDataParameter
        While myDbCommand.Parameters.Count <= index
            myDbCommand.Parameters.Add(myDbCommand.CreateParameter())
        End While
        Dim param As IDataParameter = CType(myDbCommand.Parameters(index), IDataParameter)
        param.ParameterName = myParamNames(index)
        Return param
    End Function

    Private Shared Sub StoreParameter(ByRef salParam As SalParameter, ByVal name As String, ByVal value As Object)
        If value Is Nothing OrElse TypeOf value Is String Then
            salParam.Store(name, CStr(value), 0, 0)
        ElseIf TypeOf value Is SalDecimal Then
            salParam.Store(name, CType(value, SalDecimal), 0, 0)
        ElseIf TypeOf value Is SalLong Then
            salParam.Store(name, CType(value, SalLong), 0, 0)
        ElseIf TypeOf value Is SalDate Then
            salParam.Store(name, CType(value, SalDate), 0, 0)
        ElseIf TypeOf value Is DateTime Then
            salParam.Store(name, New SalDate(CDate(value)), 0, 0)
        ElseIf TypeOf value Is Decimal OrElse TypeOf value Is Double OrElse TypeOf value Is Single Then
            salParam.Store(name, CDec(value), 0, 0)
        ElseIf TypeOf value Is Integer OrElse TypeOf value Is Long OrElse TypeOf value Is Short OrElse TypeOf value Is Byte Then
            salParam.Store(name, CLng(value), 0, 0)
        ElseIf TypeOf value Is Boolean Then
            salParam.Store(name, CBool(value), 0, 0)
        ElseIf TypeOf value Is Byte() Then
            salParam.Store(name, value, 0, 0)
        Else
            salParam.Store(name, value.ToString(), 0, 0)
        End If
    End Sub

    ''' <summary>
    ''' The adapters switch on one name for each kind of data; the SAL number types map to them.
    ''' </summary>
    Private Shared Function AdapterType(ByVal original As OriginalParamType) As OriginalParamType
        Select Case original
            Case OriginalParamType.SalLongParam, OriginalParamType.BooleanParam
                Return OriginalParamType.IntegerParam
            Case OriginalParamType.SalDecimalParam
                Return OriginalParamType.NumberParam
            Case Else
                Return original
        End Select
    End Function

    ''' <summary>
    ''' Prepares the method that writes returned parameter values into the bind variables.
    ''' </summary>
    Public Sub SetupGetParamDelegate(ByVal objBind As Boolean, ByVal deriveFlag As Boolean)
        If Not objBind OrElse myOutputDelegate IsNot Nothing OrElse Not SupportsOutputParameters Then Return
        myOutputDelegate = BuildSetDelegate(myBinds, myBindContext, "GetParamValue")
    End Sub

    Public Sub FireGetParameters()
        If myOutputDelegate IsNot Nothing Then
            myOutputDelegate(myBindContext.CodeContext, myBindContext.hWndItem, Me)
        End If
    End Sub

    ''' <summary>
    ''' Prepares the method that writes a fetched row into the INTO variables of the context.
    ''' </summary>
    Public Sub SetupIntoDelegate(ByVal hContext As SalContext)
        Dim ctx As SalContext = ContextOf(hContext)
        If myIntos.Count = 0 OrElse ctx Is Nothing Then
            myIntoDelegate = Nothing
        ElseIf myIntoDelegate Is Nothing OrElse Not ctx.Equals(myIntoContext) Then
            myIntoDelegate = BuildSetDelegate(myIntos, ctx, "GetIntoValue")
            myIntoContext = ctx
        End If
    End Sub

    ''' <summary>
    ''' Emits a method that, for each name, asks the statement's source method for value i in the
    ''' variable's type and stores it through SalEvaluator's set path.
    ''' </summary>
    Private Function BuildSetDelegate(ByVal names As List(Of String), ByVal ctx As SalContext, ByVal sourceName As String) As IntoBindDelegate
        Dim argTypes() As Type = {GetType(IVariableLookup), GetType(IVarLookupWindow), GetType(SqlStatement)}
        Dim method As New DynamicMethod("IntoBindMethod", Nothing, argTypes, ctx.cxtModule, True)
        Dim il As ILGenerator = method.GetILGenerator()
        Dim source As MethodInfo = GetType(SqlStatement).GetMethod(sourceName, BindingFlags.Instance Or BindingFlags.Public)
        Dim typeFromHandle As MethodInfo = GetType(Type).GetMethod("GetTypeFromHandle")
        Dim steps As New List(Of EvalOp)

        For i As Integer = 0 To names.Count - 1
            ' The get path, emitted into a scratch method, tells the variable's type.
            Dim targetType As Type = Nothing
            Dim probe As New DynamicMethod("IntoTypeProbe", GetType(Object), argTypes, ctx.cxtModule, True)
            SalEvaluator.LookupRef(names(i), probe.GetILGenerator(), ctx, True, steps, targetType, Nothing, Nothing)
            steps.Clear()

            Dim slot As LocalBuilder = il.DeclareLocal(targetType)
            il.Emit(OpCodes.Ldarg_2)
            il.Emit(OpCodes.Ldc_I4, i)
            il.Emit(OpCodes.Ldtoken, targetType)
            il.Emit(OpCodes.Call, typeFromHandle)
            il.Emit(OpCodes.Callvirt, source)
            il.Emit(OpCodes.Unbox_Any, targetType)
            il.Emit(OpCodes.Stloc, slot)

            Dim setType As Type = Nothing
            SalEvaluator.LookupRef(names(i), il, ctx, True, steps, setType, CShort(slot.LocalIndex), targetType)
            EvalOp.GenerateAllIL(steps)
            steps.Clear()
        Next
        il.Emit(OpCodes.Ret)
        Return CType(method.CreateDelegate(GetType(IntoBindDelegate)), IntoBindDelegate)
    End Function

    ''' <summary>
    ''' Column index of the fetched row, converted to the INTO variable's type.
    ''' </summary>
    Public Function GetIntoValue(ByVal index As Integer, ByVal targetType As Type) As Object
        Dim value As Object = Nothing
        If myCurrentRow IsNot Nothing AndAlso index < myCurrentRow.Table.Columns.Count Then value = myCurrentRow(index)
        Return ToSalValue(value, targetType)
    End Function

    ''' <summary>
    ''' Parameter index after execution, converted to the bind variable's type; an input-only
    ''' parameter gives back the value it was bound with.
    ''' </summary>
    Public Function GetParamValue(ByVal index As Integer, ByVal targetType As Type) As Object
        Return ToSalValue(CType(myDbCommand.Parameters(index), IDataParameter).Value, targetType)
    End Function

    ''' <summary>
    ''' A database value as the SAL type: NULL becomes the type's NULL (an empty string for text).
    ''' </summary>
    Private Shared Function ToSalValue(ByVal value As Object, ByVal targetType As Type) As Object
        If value Is DBNull.Value Then value = Nothing
        If targetType Is GetType(String) Then
            If value Is Nothing Then Return String.Empty
            If TypeOf value Is Byte() Then Return System.Text.Encoding.Default.GetString(CType(value, Byte()))
            Return value.ToString()
        ElseIf targetType Is GetType(SalDecimal) Then
            Return New SalDecimal(value)
        ElseIf targetType Is GetType(SalLong) Then
            Return New SalLong(value)
        ElseIf targetType Is GetType(SalDate) Then
            Return New SalDate(value)
        ElseIf value Is Nothing Then
            If targetType.IsValueType Then Return Activator.CreateInstance(targetType)
            Return Nothing
        ElseIf targetType.IsInstanceOfType(value) Then
            Return value
        Else
            Return Convert.ChangeType(value, targetType)
        End If
    End Function

#End Region

#Region "Reading INTO values"

    ''' <summary>
    ''' The text of INTO column n (1-based) of the fetched row; False when there is no such value.
    ''' </summary>
    Public Function GetInto(ByVal n As Integer, ByRef value As String) As Boolean
        If myCurrentRow Is Nothing OrElse n < 1 OrElse n > myCurrentRow.Table.Columns.Count Then Return False
        value = CStr(ToSalValue(myCurrentRow(n - 1), GetType(String)))
        Return True
    End Function

    ''' <summary>
    ''' The fetched row as a grid row: column 0 of the grid holds the row flags, so the values
    ''' start at index 1.
    ''' </summary>
    Public Sub GetGridRow(ByVal row As DataRow, ByRef values() As Object)
        values = New Object(row.Table.Columns.Count - 1) {}
        If myCurrentRow Is Nothing Then Return
        For i As Integer = 0 To Math.Min(myCurrentRow.Table.Columns.Count, values.Length - 1) - 1
            values(i + 1) = myCurrentRow(i)
        Next
    End Sub

    ''' <summary>
    ''' Writes the INTO variable names to IntoColumns; True when there were any.
    ''' </summary>
    Public Function IntoArrayToString() As Boolean
        If myIntos.Count = 0 Then Return False
        myIntoColumns = String.Join(",", myIntos)
        Return True
    End Function

#End Region

End Class
