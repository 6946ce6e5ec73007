''' <summary>
''' Stores query parameter data and copies it into an ADO.NET command. ArrayBindParameterInfo
''' records an index with inclusive lower and upper bounds. SqlParameter carries a value, a
''' one-based position, a direction and a DbType. SqlParameterCollection gathers parameters, and
''' MergeParameters writes each value into the command parameter at the matching slot. The command's
''' parameters must already exist, because merging only assigns values and never adds parameters.
''' </summary>
Public Class ArrayBindParameterInfo
    Private myIndex As Integer
    Private myLowerBound As Integer
    Private myUpperBound As Integer

    Public Property Index() As Integer
        Get
            Return myIndex
        End Get
        Set(ByVal value As Integer)
            myIndex = value
        End Set
    End Property

    Public Property LowerBound() As Integer
        Get
            Return myLowerBound
        End Get
        Set(ByVal value As Integer)
            myLowerBound = value
        End Set
    End Property

    Public Property UpperBound() As Integer
        Get
            Return myUpperBound
        End Get
        Set(ByVal value As Integer)
            myUpperBound = value
        End Set
    End Property

    ''' <summary>
    ''' Counts an inclusive range, so upper 5 and lower 2 give 4; upper 1 and lower 2 give 0.
    ''' </summary>
    Public Shared Function GetLength(ByVal upper As Integer, ByVal lower As Integer) As Integer
        Return (upper - lower) + 1
    End Function
End Class

Public Class SqlParameter
    ''' <summary>
    ''' Until Value is set, GetValueType reports System.Object.
    ''' </summary>
    Private _value As Object = New Object
    ''' <summary>
    ''' -1 marks an unassigned position; MergeParameters turns it into a negative index and skips
    ''' it.
    ''' </summary>
    Private _pos As Integer = -1
    Private _direction As System.Data.ParameterDirection
    Private _dbtype As System.Data.DbType
    Public Property Value() As Object
        Get
            Return _value
        End Get
        Set(ByVal value As Object)
            _value = value
        End Set
    End Property


    Public Property Position() As Integer
        Get
            Return _pos
        End Get
        Set(ByVal value As Integer)
            _pos = value
        End Set
    End Property

    ''' <summary>
    ''' Throws NullReferenceException if Value was set to Nothing.
    ''' </summary>
    Public Function GetValueType() As Type
        Return _value.GetType()
    End Function

    Public Property DbDirection() As System.Data.ParameterDirection
        Get
            Return _direction
        End Get
        Set(ByVal value As System.Data.ParameterDirection)
            _direction = value
        End Set
    End Property

    Public Property DatabaseType() As System.Data.DbType
        Get
            Return _dbtype
        End Get
        Set(ByVal value As System.Data.DbType)
            _dbtype = value
        End Set
    End Property
End Class

Public Class SqlParameterCollection
    ''' <summary>
    ''' Kept in insertion order; two entries with the same position both get written, so the later
    ''' one's value wins.
    ''' </summary>
    Private _list As New List(Of SqlParameter)

    Public Sub Clear()
        _list.Clear()
    End Sub

    Public Sub AddParameter(ByVal p As SqlParameter)
        _list.Add(p)
    End Sub

    Public Sub AddParameter(ByVal onebasedIndex As Integer, ByVal val As Object)
        Dim p As New SqlParameter()
        p.Value = val
        p.Position = onebasedIndex
        _list.Add(p)
    End Sub

    ''' <summary>
    ''' Only the values of existing command parameters are assigned; direction and DbType are not
    ''' copied.
    ''' </summary>
    Public Function MergeParameters(ByRef dest As System.Data.IDbCommand, ByRef providerType As ProviderType) As Boolean
        Dim adj As Integer = 1 'Position is one-based in "SqlParameter" class
        ' For ODBC and DB2_STARSQL the position is used as the index directly; other providers
        ' subtract one, so position 3 maps to index 2.
        If providerType = providerType.ODBC Or providerType = providerType.DB2_STARSQL Then
            adj = 0 'ODBC is an exception to the one-based rule
        End If

        For i As Integer = 0 To _list.Count - 1 Step 1
            Dim p As SqlParameter = _list(i)
            Dim index As Integer = p.Position - adj
            ' Positions outside the command's parameter list are skipped silently.
            If index >= 0 And index < dest.Parameters.Count Then
                Dim tmp As System.Data.IDataParameter = TryCast(dest.Parameters(index), System.Data.IDataParameter)
                If Not tmp Is Nothing Then
                    Dim val As Object = p.Value

                    'check for null and handle the runtime number types
                    If TypeOf (val) Is SalSystem.SalLong Then
                        Dim sl As SalSystem.SalLong = CType(val, SalSystem.SalLong)
                        If sl.IsNull = True Then
                            val = Nothing
                        Else
                            val = sl.Value
                        End If
                    ElseIf TypeOf (val) Is SalSystem.SalDecimal Then
                        Dim sl As SalSystem.SalDecimal = CType(val, SalSystem.SalDecimal)
                        If sl.IsNull = True Then
                            val = Nothing
                        Else
                            val = sl.Value
                        End If
                    End If

                    tmp.Value = val
                End If
            End If
        Next
        ' Returns True even when some parameters were skipped.
        Return True
    End Function
End Class
