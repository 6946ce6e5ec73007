''' <summary>
''' Row flags, table messages and SQL results that the child grid tests.
''' </summary>
Public NotInheritable Class SalConst
    Private Sub New()
    End Sub

    Public Const SAM_ControlType_TabPage As Long = 576

    Public Enum SalEventType As Long
        On_FetchRowDone = &H202D
        ''' <summary>SAM_RowSetContext: the row in lParam became the context row.</summary>
        On_SelChangeRow = &H2037
    End Enum

    Public Enum SalRowFlag As Long
        Selected = &H2
        All = -1
    End Enum

    Public Enum SqlMessage As Long
        ''' <summary>What FetchNext returns in its result once no row is left (FETCH_EOF).</summary>
        SAL_SQL_END_OF_QUERY = 1
    End Enum
End Class
