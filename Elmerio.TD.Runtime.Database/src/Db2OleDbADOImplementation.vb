' Adjusts OLE DB parameter typing for DB2. Number and Float parameters map to Double, Real and
' Integer map to BigInt, and date parameters get DBDate or Date depending on the server version.
' The overridden hooks are the ones OleDbADOImplementation.PrepareParameter calls when it has to
' fill in a missing type, so they change only those fallback paths.
Imports System.Data
Imports System.Data.Common

Public Class Db2OleDbADOImplementation
    Inherits OleDbADOImplementation

    Public Overrides Function OriginalTypeToProviderType(ByVal orig As OriginalParamType, ByVal serverVersion As String) As Integer
        Select Case orig
            Case OriginalParamType.NumberParam, OriginalParamType.FloatParam
                Return OleDb.OleDbType.Double
            Case OriginalParamType.RealParam, OriginalParamType.IntegerParam
                Return OleDb.OleDbType.BigInt
            Case OriginalParamType.DateParam
                ' This is a plain string comparison, character by character. A version such as
                ' "07.02" sorts below "08" and gets DBDate, while "08.01" or "09.05" gets Date.
                If (serverVersion < "08") Then
                    Return OleDb.OleDbType.DBDate
                Else
                    Return OleDb.OleDbType.Date
                End If
            Case Else
                ' Blob and String fall through to the base mapping; any kind it doesn't list comes
                ' back as 0.
                Return OriginalTypeToProviderTypeCommon(orig)
        End Select
    End Function
    Public Overrides Function GetAdoDecimalType() As DbType
        Return DbType.Double
    End Function
    Public Overridable Overloads Function GetOleDbDecimalType() As OleDb.OleDbType
        Return OleDb.OleDbType.Double
    End Function
    Public Overrides Function GetOleDBLongType() As DbType
        ' Read as an OleDbType, 20 is OleDbType.BigInt, the signed 64-bit type.
        Return DbType.UInt64
    End Function
    ''' <summary>
    ''' Uses the same "08" threshold as the date case in OriginalTypeToProviderType, but reads the
    ''' version through SqlHandle instead of a parameter.
    ''' </summary>
    Public Overrides Function GetOleDbDateType() As OleDb.OleDbType
        If (SqlHandle.GetServerVersion(ProviderType.DB2_OLEDB) < "08") Then
            Return OleDb.OleDbType.DBDate
        Else
            Return OleDb.OleDbType.Date
        End If
    End Function

End Class
