''' <summary>
''' Picks the ADO.NET implementation object for a provider type and returns a new instance on every
''' call. Each listed provider gets its own implementation class, while SQLServer_OLEDB,
''' Oracle_OLEDB and MSDAORA share the plain OLE DB one. Undefined and any unlisted value both fall
''' through to GenericADOImplementation. Those two cases are the only ones that use invariantName,
''' which is needed to look up a registered provider factory.
''' </summary>
Public Class ADOImplementationCreator

    Shared Function GetImplementation(ByVal type As Database.ProviderType, ByVal invariantName As String) As ADOImplementation
        Select Case type
            Case ProviderType.Oracle
                Return New OracleADOImplementation
            Case ProviderType.ODBC
                Return New OdbcADOImplementation
            Case ProviderType.DB2_STARSQL
                Return New ODBCStarSQLImplementation
            Case ProviderType.SQLBASE
                Return New SQLBaseADOImplementation
            Case ProviderType.Informix
                Return New InformixADOImplementation
            Case ProviderType.Sybase
                Return New SybaseADOImplementation

                ' we will treat sqlbase and db2  a little different - these are native .net providers and need to be treated a little differently
            Case ProviderType.SQLBase_OLEDB
                Return New SqlbaseOleDbADOImplementation
            Case ProviderType.DB2_OLEDB
                Return New Db2OleDbADOImplementation
            Case ProviderType.SQLServer_OLEDB, ProviderType.Oracle_OLEDB, ProviderType.MSDAORA
                Return New OleDbADOImplementation

            Case Elmerio.TD.Runtime.Database.ProviderType.Undefined
                Return New GenericADOImplementation(invariantName)

            Case Else
                Return New GenericADOImplementation(invariantName)
        End Select
    End Function


End Class
