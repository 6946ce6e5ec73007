''' <summary>
''' Holds one connection's settings as produced by an IConnectionBuilder.
''' </summary>
Public Class ConnectionDefinition
    Private m_connectionString As String = String.Empty
    Private m_providerType As Database.ProviderType = Database.ProviderType.Undefined
    Private m_databaseType As String = String.Empty
    Private m_iniFileLine As String = String.Empty
    ''' <summary>
    ''' Starts as Nothing, not an empty list. A caller reading IniFileSectionLines before it is set
    ''' gets Nothing.
    ''' </summary>
    Private m_iniFileSectionLines As ArrayList = Nothing

    ''' <summary>
    ''' Each property stores and returns its field as is, with no checks. Callers that never set a
    ''' property get the field's initial value.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return m_connectionString
        End Get
        Set(ByVal Value As String)
            m_connectionString = Value
        End Set
    End Property
    Public Property ProviderType() As Database.ProviderType
        Get
            Return m_providerType
        End Get
        Set(ByVal Value As Database.ProviderType)
            m_providerType = Value
        End Set
    End Property
    Public Property DatabaseType() As String
        Get
            Return m_databaseType
        End Get
        Set(ByVal Value As String)
            m_databaseType = Value
        End Set
    End Property
    Public Property IniFileLine() As String
        Get
            Return m_iniFileLine
        End Get
        Set(ByVal Value As String)
            m_iniFileLine = Value
        End Set
    End Property
    ''' <summary>
    ''' The setter keeps the caller's ArrayList reference and the getter hands that same reference
    ''' back, so later changes to the list are seen through this property.
    ''' </summary>
    Public Property IniFileSectionLines() As ArrayList
        Get
            Return m_iniFileSectionLines
        End Get
        Set(ByVal Value As ArrayList)
            m_iniFileSectionLines = Value
        End Set
    End Property
End Class


''' <summary>
''' The constructor normalizes the six settings once. GetConnections then picks one builder from the
''' UDL and database name and returns that builder's result.
''' </summary>
Public Class ConnectionBuilder
    Implements IConnectionBuilder

    ''' <summary>
    ''' Once constructed, none of these four fields is Nothing, because each holds either a default
    ''' or the result of Trim.
    ''' </summary>
    Private m_sqlDatabase As String
    Private m_sqlUser As String
    Private m_sqlPassword As String
    Private m_sqlUdl As String
    Private m_tdReleaseDir As String
    Private m_tdIniFilePath As String

    ''' <summary>
    ''' TDReleaseDir and iniFilePath are trimmed unconditionally and must not be Nothing. When both
    ''' database and UDL are empty, the database is defaulted. The credentials are defaulted only if
    ''' both user and password are empty.
    ''' </summary>
    Public Sub New(ByVal SqlDatabase As String, ByVal SqlUser As String, ByVal SqlPassword As String, ByVal SqlUdl As String, ByVal TDReleaseDir As String, ByVal iniFilePath As String)
        m_tdReleaseDir = TDReleaseDir.Trim()
        m_tdIniFilePath = iniFilePath.Trim()
        ' In Visual Basic, "=" against String.Empty is also True for Nothing.
        If SqlDatabase = String.Empty And SqlUdl = String.Empty Then
            m_sqlDatabase = "ISLAND"
            ' Set explicitly, so a UDL passed as Nothing is stored as String.Empty.
            m_sqlUdl = String.Empty
            If SqlPassword = String.Empty And SqlUser = String.Empty Then
                m_sqlPassword = "SYSADM"
                m_sqlUser = "SYSADM"
            Else
                ' Only one of user and password was given here. Trim then fails if the other one
                ' is Nothing.
                m_sqlUser = SqlUser.Trim()
                m_sqlPassword = SqlPassword.Trim()
            End If
        Else
            ' In this branch all four values are trimmed. For example, database "MYDB" with user
            ' Nothing throws a NullReferenceException, even though UDL is empty.
            m_sqlDatabase = SqlDatabase.Trim()
            m_sqlUser = SqlUser.Trim()
            m_sqlPassword = SqlPassword.Trim()
            m_sqlUdl = SqlUdl.Trim()
        End If
    End Sub
    ''' <summary>
    ''' The UDL takes precedence over a CONNECTIONSTRING: prefix. Anything else is resolved through
    ''' the ini file.
    ''' </summary>
    Public Function GetConnections(ByRef connections() As ConnectionDefinition) As Boolean Implements IConnectionBuilder.GetConnections
        Dim ConnectionBuilder As IConnectionBuilder = Nothing
        ' The checks run in this order and the first True one wins. A non-empty UDL selects OLE DB
        ' even when the database starts with CONNECTIONSTRING:.
        If Me.IsOleDBConnection() Then
            ConnectionBuilder = New OleDBConnectionBuilder(m_sqlUdl, m_sqlUser, m_sqlPassword)
        ElseIf Me.IsConnectionStringConnection Then
            ConnectionBuilder = New ConnectionStringConnectionBuilder(m_sqlDatabase, m_sqlUser, m_sqlPassword)
        ElseIf Me.IsDotNetConnection Then
            ConnectionBuilder = New NetConnectionStringConnectionBuilder(m_sqlDatabase, m_sqlUser, m_sqlPassword)
        Else
            ' This is the only builder that receives the release directory and the ini file path.
            ConnectionBuilder = New SqlIniConnectionBuilder(m_sqlDatabase, m_sqlUser, m_sqlPassword, m_tdReleaseDir, m_tdIniFilePath)
        End If
        ' Both the Boolean and any change to connections come from the chosen builder. The three
        ' builders defined below return False and do not assign connections.
        Return ConnectionBuilder.GetConnections(connections)
    End Function
    ''' <summary>
    ''' m_sqlDatabase is always non-Nothing after construction, so ToUpper runs on a real string.
    ''' The prefix is matched after trimming, so leading spaces do not block a match.
    ''' </summary>
    Public Function IsConnectionStringConnection() As Boolean
        ' ToUpper makes the prefix match case-insensitive. For example, "connectionstring:..."
        ' also matches.
        Return m_sqlDatabase.ToUpper.StartsWith("CONNECTIONSTRING:")
    End Function
    ''' <summary>
    ''' The UDL was trimmed in the constructor, so a UDL of "  " is empty here and does not select
    ''' OLE DB.
    ''' </summary>
    Public Function IsOleDBConnection() As Boolean
        ' Any non-empty UDL selects OLE DB, whatever the database name is.
        Return m_sqlUdl <> String.Empty
    End Function
    Public Function IsDotNetConnection() As Boolean
        ' Always False, so GetConnections never reaches the NetConnectionStringConnectionBuilder
        ' branch.
        Return False
    End Function
End Class

Friend Class OleDBConnectionBuilder
    Implements IConnectionBuilder

    Private m_SqlUdl As String
    Private m_SqlUser As String
    Private m_sqlPassword As String

    ''' <summary>
    ''' Values are stored as given without trimming. ConnectionBuilder has already trimmed or
    ''' defaulted them.
    ''' </summary>
    Public Sub New(ByVal SqlUdl As String, ByVal SqlUser As String, ByVal SqlPassword As String)
        m_SqlUdl = SqlUdl
        m_SqlUser = SqlUser
        m_sqlPassword = SqlPassword
    End Sub

    ''' <summary>
    ''' Returns False and leaves connections as the caller passed it.
    ''' </summary>
    Public Function GetConnections(ByRef connections() As ConnectionDefinition) As Boolean Implements IConnectionBuilder.GetConnections
        Return False
    End Function
End Class

Friend Class ConnectionStringConnectionBuilder
    Implements IConnectionBuilder

    Private m_sqlDatabase As String
    Private m_sqlUser As String
    Private m_sqlPassword As String

    Public Sub New(ByVal SqlDatabase As String, ByVal SqlUser As String, ByVal SqlPassword As String)
        m_sqlDatabase = SqlDatabase
        m_sqlUser = SqlUser
        m_sqlPassword = SqlPassword
    End Sub
    ''' <summary>
    ''' Returns False without assigning connections. The database value, still with its
    ''' CONNECTIONSTRING: prefix, is stored but not read here.
    ''' </summary>
    Public Function GetConnections(ByRef connections() As ConnectionDefinition) As Boolean Implements IConnectionBuilder.GetConnections
        Return False
    End Function
End Class

Friend Class NetConnectionStringConnectionBuilder
    Implements IConnectionBuilder

    Private m_sqlDatabase As String
    Private m_sqlUser As String
    Private m_sqlPassword As String

    Public Sub New(ByVal SqlDatabase As String, ByVal SqlUser As String, ByVal SqlPassword As String)
        m_sqlDatabase = SqlDatabase
        m_sqlUser = SqlUser
        m_sqlPassword = SqlPassword
    End Sub
    ''' <summary>
    ''' Returns False without assigning connections, like the other two builders in this file.
    ''' </summary>
    Public Function GetConnections(ByRef connections() As ConnectionDefinition) As Boolean Implements IConnectionBuilder.GetConnections
        Return False
    End Function
End Class
