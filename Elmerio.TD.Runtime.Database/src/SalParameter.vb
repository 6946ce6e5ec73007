' Holds one named command parameter and works out how it should be typed, sized and valued for a
' given database provider. Each Store overload records the name, value, a source-type tag and
' default size, and marks the parameter bound. The ADODatatype, Size and ProviderParamType getters
' fill in anything still unset the first time they are read, based on the provider type.
' ProviderParamType and Value consult an ADOImplementation chosen by provider type and invariant
' name, so InvariantName and ProviderType should be set before those are read.
Imports System.Data.OleDb
Imports System.Runtime.CompilerServices
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Data
Imports Elmerio.TD.Runtime.SalSystem

Friend Structure SalParameter
    Private myBound As Boolean
    ''' <summary>
    ''' Zero means no provider type was given, which lets ProviderParamType look it up later.
    ''' </summary>
    Private myProviderDatatype As Int32
    Private mySize As Int32
    Private myName As String
    ''' <summary>
    ''' Left at AnsiString, the zero default of DbType, when a Store overload chose no type;
    ''' ADODatatype treats that as unresolved.
    ''' </summary>
    Private myADODatatype As DbType
    Private myValue As Object
    Private myOriginalDatatype As OriginalParamType
    Private myProviderType As ProviderType
    Private myInvariantName As String

    Friend Property InvariantName() As String
        Get
            Return myInvariantName
        End Get
        Set(ByVal Value As String)
            myInvariantName = Value
        End Set
    End Property

    Friend ReadOnly Property OriginalDatatype() As OriginalParamType
        Get
            Return myOriginalDatatype
        End Get
    End Property

    Friend ReadOnly Property Name() As String
        Get
            Return myName
        End Get
    End Property

    Friend ReadOnly Property Size() As Int32
        Get
            If myOriginalDatatype = OriginalParamType.StringParam Then
                If mySize = 0 Then
                    ' For Oracle or input/output parameters, string buffers are at least 256 long.
                    ' For example, "abc" gets 256 and a 300-character value gets 300; other
                    ' providers get the exact length, 3 for "abc".
                    If myProviderType = ProviderType.Oracle OrElse SqlHandle.UseInputOutputParams Then
                        If CStr(myValue).Length > 256 Then
                            ' Writing mySize caches the result, so later reads skip this
                            ' calculation.
                            mySize = CStr(myValue).Length
                        Else
                            mySize = 256
                        End If
                    Else
                        mySize = CStr(myValue).Length
                    End If
                End If
            End If
            Return mySize
        End Get
    End Property

    Friend ReadOnly Property ADODatatype() As DbType
        Get
            If myADODatatype = DbType.AnsiString Then
                ' Only the source types whose Store overload may leave the type unset are mapped
                ' here.
                Select Case myOriginalDatatype
                    Case OriginalParamType.LongParam, OriginalParamType.SalLongParam
                        Select Case myProviderType
                            ' Oracle gets Int32 for integer and Boolean values, while every other
                            ' provider gets Int64.
                            Case ProviderType.Sybase
                                myADODatatype = DbType.Int64
                            Case ProviderType.DB2_OLEDB
                                myADODatatype = DbType.Int64
                            Case ProviderType.Oracle
                                myADODatatype = DbType.Int32
                            Case Else
                                myADODatatype = DbType.Int64
                        End Select
                    Case OriginalParamType.BooleanParam
                        Select Case myProviderType
                            Case ProviderType.Sybase
                                myADODatatype = DbType.Int64
                            Case ProviderType.DB2_OLEDB
                                myADODatatype = DbType.Int64
                            Case ProviderType.Oracle
                                myADODatatype = DbType.Int32
                            Case Else
                                myADODatatype = DbType.Int64
                        End Select
                    Case OriginalParamType.DecimalParam, OriginalParamType.SalDecimalParam
                        Select Case myProviderType
                            ' DB2_OLEDB gets Double for decimals; every other provider gets
                            ' Decimal.
                            Case ProviderType.DB2_OLEDB
                                myADODatatype = DbType.Double
                            Case Else
                                myADODatatype = DbType.[Decimal]
                        End Select
                    Case OriginalParamType.SalDateParam
                        ' A null SalDate gets Date only on Oracle; on other providers the type
                        ' stays AnsiString.
                        If myValue Is Nothing Then
                            If myProviderType = ProviderType.Oracle Then
                                myADODatatype = DbType.Date
                            End If
                        End If
                End Select
            End If
            Return myADODatatype
        End Get
    End Property

    Friend ReadOnly Property ProviderParamType() As Int32
        Get
            ' The provider type is looked up once and cached; a nonzero type passed to Store is
            ' never replaced.
            If myProviderDatatype = 0 Then
                Dim myImpl As ADOImplementation = ADOImplementationCreator.GetImplementation(myProviderType, myInvariantName)
                ' The server version is always read for DB2_OLEDB, whatever this parameter's own
                ' provider type is.
                myProviderDatatype = myImpl.OriginalTypeToProviderType(myOriginalDatatype, SqlHandle.GetServerVersion(ProviderType.DB2_OLEDB))
            End If
            Return myProviderDatatype
        End Get
    End Property

    Friend ReadOnly Property Value() As Object
        Get
            If myValue Is Nothing Then
                Return Nothing
            End If
            Dim myImpl As ADOImplementation = ADOImplementationCreator.GetImplementation(myProviderType, myInvariantName)
            ' The stored size is passed as is, not the Size property, so a string size that Size
            ' has not yet filled in stays 0 here.
            Return myImpl.ModifyValueProperty(myValue, myProviderType, mySize)
        End Get
    End Property

    Friend ReadOnly Property Bound() As Boolean
        Get
            Return myBound
        End Get
    End Property

    Friend Property ProviderType() As ProviderType
        Get
            Return myProviderType
        End Get
        Set(ByVal value As ProviderType)
            myProviderType = value
            ' A SalDate sent to DB2_STARSQL becomes a string parameter with its value converted
            ' once. This is checked only when ProviderType is set, so it must be set after the
            ' SalDate Store; a later Store would reset the source type. InvariantName should be
            ' set first because it picks the implementation.
            If myOriginalDatatype = OriginalParamType.SalDateParam AndAlso myProviderType = ProviderType.DB2_STARSQL Then
                myOriginalDatatype = OriginalParamType.StringParam
                myADODatatype = DbType.String
                Dim myImpl As ADOImplementation = ADOImplementationCreator.GetImplementation(myProviderType, InvariantName)
                myValue = myImpl.ModifyValueProperty(myValue, myProviderType, mySize)
            End If
        End Set
    End Property

    Friend Sub Store(ByVal newName As String, ByVal newValue As String, ByVal newSize As Int32, ByVal newDatatype As Int32)
        myOriginalDatatype = OriginalParamType.StringParam
        myBound = True
        myName = newName
        myValue = newValue
        mySize = newSize
        myADODatatype = DbType.String
        ' A nonzero provider type converts to True, so 0 keeps any previously known type.
        If newDatatype Then
            myProviderDatatype = newDatatype
        End If
    End Sub

    Friend Sub Store(ByVal newName As String, ByVal newValue As Object, ByVal newSize As Int32, ByVal newDatatype As Int32)
        ' A boxed Boolean goes to the Boolean overload so it is stored as 0 or 1.
        If TypeOf newValue Is Boolean Then
            Store(newName, CBool(newValue), newSize, newDatatype)
        Else
            myOriginalDatatype = OriginalParamType.BinaryParam
            myBound = True
            myName = newName
            myValue = newValue
            ' A nonzero size given by the caller takes precedence over any size taken from the
            ' value.
            If newSize Then
                mySize = newSize
            ElseIf TypeOf newValue Is Byte() Then
                ' With no size given, a byte array uses its own length.
                mySize = DirectCast(newValue, Byte()).Length
            Else
                ' Other values with no size given use the length of their text form.
                mySize = newValue.ToString().Length
            End If
            myADODatatype = DbType.Binary
            If newDatatype Then
                myProviderDatatype = newDatatype
            End If
        End If
    End Sub

    Friend Sub Store(ByVal newName As String, ByVal newValue As SalDate, ByVal newSize As Int32, ByVal newDatatype As Int32)
        myOriginalDatatype = OriginalParamType.SalDateParam
        myBound = True
        myName = newName
        ' With no size given, dates default to 8, as do integers and Booleans; decimals default to
        ' 16.
        If newSize Then
            mySize = newSize
        Else
            mySize = 8
        End If
        If newDatatype Then
            myProviderDatatype = newDatatype
        End If
        ' A null date is stored as Nothing, so Value returns Nothing. Null SalLong and SalDecimal
        ' values are stored as DBNull.Value instead.
        If newValue.IsNull Then
            myValue = Nothing
        Else
            ' The Date type is set only for a non-null date; a null date leaves the type for
            ' ADODatatype to resolve.
            myADODatatype = DbType.[Date]
            myValue = newValue.Value
        End If
    End Sub

    Friend Sub Store(ByVal newName As String, ByVal newValue As SalLong, ByVal newSize As Int32, ByVal newDatatype As Int32)
        myOriginalDatatype = OriginalParamType.SalLongParam
        myBound = True
        myName = newName
        If newSize Then
            mySize = newSize
        Else
            mySize = 8
        End If
        If newDatatype Then
            myProviderDatatype = newDatatype
        End If
        ' The type is not set here, so ADODatatype later picks Int32 or Int64 according to the
        ' provider.
        If newValue.IsNull Then
            myValue = DBNull.Value
        Else
            myValue = newValue.Value
        End If
    End Sub

    Friend Sub Store(ByVal newName As String, ByVal newValue As Int64, ByVal newSize As Int32, ByVal newDatatype As Int32)
        myOriginalDatatype = OriginalParamType.LongParam
        myBound = True
        myName = newName
        If newSize Then
            mySize = newSize
        Else
            mySize = 8
        End If
        If newDatatype Then
            myProviderDatatype = newDatatype
        End If
        myValue = newValue
    End Sub

    Friend Sub Store(ByVal newName As String, ByVal newValue As SalDecimal, ByVal newSize As Int32, ByVal newDatatype As Int32)
        myOriginalDatatype = OriginalParamType.SalDecimalParam
        myBound = True
        myName = newName
        If newSize Then
            mySize = newSize
        Else
            mySize = 16
        End If
        If newDatatype Then
            myProviderDatatype = newDatatype
        End If
        ' A null decimal leaves the type unset, so ADODatatype resolves it to Double on DB2_OLEDB
        ' and Decimal elsewhere.
        If newValue.IsNull Then
            myValue = DBNull.Value
        Else
            myADODatatype = DbType.[Decimal]
            myValue = newValue.Value
        End If
    End Sub

    Friend Sub Store(ByVal newName As String, ByVal newValue As [Decimal], ByVal newSize As Int32, ByVal newDatatype As Int32)
        myOriginalDatatype = OriginalParamType.DecimalParam
        myBound = True
        myName = newName
        If newSize Then
            mySize = newSize
        Else
            mySize = 16
        End If
        If newDatatype Then
            myProviderDatatype = newDatatype
        End If
        myADODatatype = DbType.[Decimal]
        myValue = newValue
    End Sub

    Friend Sub Store(ByVal newName As String, ByVal newValue As Boolean, ByVal newSize As Int32, ByVal newDatatype As Int32)
        myOriginalDatatype = OriginalParamType.BooleanParam
        myBound = True
        myName = newName
        If newSize Then
            mySize = newSize
        Else
            mySize = 8
        End If
        If newDatatype Then
            myProviderDatatype = newDatatype
        End If
        ' Booleans are always sent as Int64 integers: True becomes 1 and False becomes 0.
        myADODatatype = DbType.Int64
        If Not newValue Then
            myValue = 0
        Else
            myValue = 1
        End If
    End Sub
End Structure
