' Specializes ODBC parameter handling for the DB2 StarSQL driver that
' OdbcADOImplementation.GetDatabaseType detects. Integer and Real parameters become a 32-bit Int
' instead of Numeric. Dates are sent as formatted text, and ResetDateSizeAsNeeded sets a size
' matching that text's length; the base PrepareParameter calls it before assigning param.Size.
Imports System.Data
Imports System.Data.Common

Public Class ODBCStarSQLImplementation
    Inherits OdbcADOImplementation

    Public Overrides Function OriginalTypeToProviderType(ByVal orig As OriginalParamType, ByVal serverVersion As String) As Integer
        Select Case orig
            Case OriginalParamType.RealParam, OriginalParamType.IntegerParam
                Return Odbc.OdbcType.Int
            Case Else
                Return OriginalTypeToProviderTypeCommon(orig, serverVersion)
        End Select
    End Function

    ''' <summary>
    ''' The base PrepareParameter uses this when an Integer or Real parameter arrives with the
    ''' AnsiString placeholder type.
    ''' </summary>
    Public Overrides Function GetLongDataType() As DbType
        Return DbType.Int32
    End Function

    ''' <summary>
    ''' Used in the base PrepareParameter only when the caller passed no provider type.
    ''' </summary>
    Public Overrides Function GetLongODBCType() As Odbc.OdbcType
        Return Odbc.OdbcType.Int
    End Function

    ''' <summary>
    ''' Widths match the strings from TweakDateParam: "yyyy-MM-dd HH:mm:ss.ffffff" is 26
    ''' characters and "yyyy-MM-dd" is 10.
    ''' </summary>
    Public Overrides Sub ResetDateSizeAsNeeded(ByVal providerDatatype As Integer, ByRef paramSize As Integer)
        If providerDatatype = Odbc.OdbcType.DateTime Then
            paramSize = 26
        ElseIf providerDatatype = Odbc.OdbcType.Date Then
            paramSize = 10
        End If
    End Sub

    Public Overrides Sub TweakDateParam(ByRef param As System.Data.IDataParameter, ByRef inValue As SalSystem.SalDate, ByVal ProviderDbType As Integer, ByVal nullData As Boolean, ByVal remoteConnection As Boolean)
        If ProviderDbType = Odbc.OdbcType.DateTime Then
            ' The width is 10 for the date, 1 for the space, 8 for the time, 1 for the dot and 6
            ' fractional digits, which gives the 26 set above.
            param.Value = inValue.Value.ToString("yyyy-MM-dd HH:mm:ss.ffffff")
        ElseIf ProviderDbType = Odbc.OdbcType.Date Then
            param.Value = inValue.Value.ToString("yyyy-MM-dd")
        End If
    End Sub

    Public Overrides Function ModifyValueProperty(ByRef inValue As Object, ByVal providerDataType As ProviderType, ByRef size As Integer) As Object
        Return inValue
    End Function
End Class
