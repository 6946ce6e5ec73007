''' <summary>
''' Records a bind type for each 1-based column, and every column starts as Text; columns 1 to 32
''' exist from construction, and GetBind or SetBind on a higher column first appends Text entries up
''' to it, so a new object asked for column 40 gains eight entries at indexes 32 to 39.
''' </summary>
Public Class LongBindData
	Private _list As ArrayList
	Private _isTranslated As Boolean
	Private Const defaultCapacity As Integer = 32

	Public Enum BindType As Integer
		Text = 22
		Binary = 23
		Informix = 24
	End Enum

	Public Sub New()
		_isTranslated = False
		_list = New ArrayList(defaultCapacity)
		Dim i As Integer
		For i = 0 To defaultCapacity - 1
			_list.Add(BindType.Text)
		Next
	End Sub

	Public Function GetBind(ByVal column As Integer) As BindType
		If column > _list.Capacity Then
			GrowList(column)
		End If
		' Column 0 or less maps to a negative index, which the ArrayList indexer rejects with
		' ArgumentOutOfRangeException.
		Return CType(_list(column - 1), BindType)
	End Function

	Public Sub SetBind(ByVal column As Integer, ByVal bType As BindType)
		If column > _list.Capacity Then
			GrowList(column)
		End If
		_list(column - 1) = bType
	End Sub

	Private Sub GrowList(ByVal column As Integer)
		Dim oldCapacity As Integer = _list.Capacity
		If Not (column > oldCapacity) Then
			Throw New IndexOutOfRangeException()
		End If
		_list.Capacity = column
		Dim i As Integer
		For i = oldCapacity To column - 1
			_list.Add(BindType.Text)
		Next
	End Sub
End Class
