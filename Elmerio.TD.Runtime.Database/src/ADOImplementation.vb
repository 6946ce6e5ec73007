Imports System.Data
Imports System.Data.Common

''' <summary>
''' The provider-specific half of the data access: one subclass per kind of ADO.NET provider,
''' chosen by ADOImplementationCreator. SalConnection, SqlHandle and SqlStatement reach the
''' provider only through these members.
''' </summary>
Public MustInherit Class ADOImplementation

    ''' <summary>
    ''' The sql.ini entry the connection was built from; Nothing for direct connections.
    ''' </summary>
    Public Property ConfigFileInfo As ConnectionDefinition

    Public MustOverride Function GetConnection() As IDbConnection
    Public MustOverride Function GetIsolationLevel() As IsolationLevel
    Public MustOverride Function GetCommand() As IDbCommand
    Public MustOverride Function GetDataAdapter() As DbDataAdapter
    Public MustOverride Function GetDataAdapterFromCommand(ByVal command As IDbCommand) As DbDataAdapter
    Public MustOverride Sub GetDatabaseType(ByRef typeName As String, ByVal connection As SalConnection, ByRef provider As ProviderType)
    Public MustOverride Sub RaiseSqlException(ByVal handle As SqlHandle, ByVal exOriginal As Exception, ByVal useErrException As Boolean, ByVal context As String, ByRef returnStatus As Boolean, ByVal conn As SalConnection)
    Public MustOverride Sub SignalError(ByVal useErrorException As Boolean, ByVal handle As SqlHandle, ByRef lastKnownError As Integer, ByRef description As String, ByVal exOriginal As Exception, ByVal errorEventOff As Boolean, ByVal context As String, ByRef returnStatus As Boolean, ByVal connection As SalConnection)
    Public MustOverride Sub BuildErrorInfo(ByRef curHandle As SqlHandle, ByVal colErrors As ICollection, ByRef errorDescriptions As Collection, ByRef errorNum As Integer, ByRef errorText As String)
    Public MustOverride Function OriginalTypeToProviderType(ByVal orig As OriginalParamType, ByVal serverVersion As String) As Integer
    Public MustOverride Sub SetParamSize(ByRef param As IDataParameter, ByVal size As Integer)
    Public MustOverride Function PrepareParameter(ByVal paramIdx As Integer, ByVal paramName As String, ByVal originalDatatype As OriginalParamType, ByVal paramSize As Integer, ByVal paramADOType As DbType, ByVal providerDatatype As Integer, ByRef myDbCommand As IDbCommand, ByVal mySqlType As SqlStatement.SQLType, ByVal myIsFunctionCall As Boolean) As IDataParameter
    Public MustOverride Sub DeriveParameters(ByVal command As IDbCommand, ByRef ParametersWereSet As Boolean, ByVal Type As SqlStatement.SQLType)

    Public Overridable Function GetServerVersion(ByVal conn As IDbConnection) As String
        Dim dbConn As DbConnection = TryCast(conn, DbConnection)
        If dbConn Is Nothing Then Return String.Empty
        Return dbConn.ServerVersion
    End Function

    Public Overridable Function ModifyShouldUseTransactions(ByVal shouldUse As Boolean, ByVal type As SqlStatement.SQLType) As Boolean
        Return shouldUse
    End Function

    ''' <summary>
    ''' Lets a provider adjust a date parameter after its value is set; the base leaves it.
    ''' </summary>
    Public Overridable Sub TweakDateParam(ByRef param As IDataParameter, ByRef inValue As SalDate, ByVal ProviderDbType As Integer, ByVal nullData As Boolean, ByVal remoteConnection As Boolean)
    End Sub

    Public Overridable Sub SafeChangeParamSize(ByRef param As IDataParameter, ByRef size As Integer)
        SetParamSize(param, size)
    End Sub

    Public Overridable Function ModifyValueProperty(ByRef inValue As Object, ByVal providerDataType As ProviderType, ByRef size As Integer) As Object
        Return inValue
    End Function

    ''' <summary>
    ''' Sets how much of a long column is read with each row, for providers that read it apart.
    ''' </summary>
    Public Overridable Sub SetLongFetchSize(ByVal command As IDbCommand, ByVal size As Integer)
    End Sub

End Class
