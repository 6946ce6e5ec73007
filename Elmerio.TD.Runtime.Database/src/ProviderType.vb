''' <summary> 
''' This enumeration defines the .Net Providers supported by SQLWindows
''' </summary> 
Public Enum ProviderType
    ''' <summary>
    ''' Undefined comes first, so an unset ProviderType field reads as Undefined.
    ''' </summary>
    Undefined
    SQLBase_OLEDB
    SQLServer_OLEDB
    Oracle_OLEDB
    ODBC
    Oracle
    MSDAORA
    DB2_OLEDB
    DB2_STARSQL
    SQLBase
    SYBASE
    INFORMIX
    SQLServer_SQLCLIENT
End Enum
