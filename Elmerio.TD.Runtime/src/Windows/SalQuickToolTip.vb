' Tooltip and status-bar text live on the window itself. Each shared method casts the ISalWindow
' to IControl and reads or writes its ToolTip and StatusText, so no registration step comes before
' setting or reading text. A non-Nothing window that does not implement IControl makes CType throw
' InvalidCastException.
Imports Elmerio.TD.Runtime.Wpf.Emulation

Namespace Windows
Public Class SalQuickToolTip
	''' <summary>
	''' These fields back only the two instance properties; the shared methods never read them.
	''' </summary>
	Dim m_tooltipText As String
	Dim m_statusText As String

	Public Property TooltipText() As String
		Get
			Return Me.m_tooltipText
		End Get
		Set(ByVal value As String)
			Me.m_tooltipText = value
		End Set
	End Property

	Public Property StatusText() As String
		Get
			Return Me.m_statusText
		End Get
		Set(ByVal value As String)
			Me.m_statusText = value
		End Set
	End Property

	''' <summary>
	''' Returns True once both values are stored. DeleteTool clears them by storing Nothing.
	''' </summary>
	Public Shared Function AddTool(ByVal win As ISalWindow, ByVal tip As String, ByVal status As String) As Boolean
		Dim control As IControl = CType(win, IControl)
		control.ToolTip = tip
		control.StatusText = status
		Return True
	End Function

	Public Shared Function DeleteTool(ByVal win As ISalWindow) As Boolean
		Dim control As IControl = CType(win, IControl)
		control.ToolTip = Nothing
		control.StatusText = Nothing
		Return True
	End Function

	''' <summary>
	''' An unset (Nothing) status becomes String.Empty, so callers always receive a string.
	''' </summary>
	Public Shared Function GetStatusText(ByVal win As ISalWindow) As String
		Dim control As IControl = CType(win, IControl)
		If control.StatusText Is Nothing Then
			Return String.Empty
		Else
			Return control.StatusText
		End If
	End Function

	Public Shared Function GetTipText(ByVal win As ISalWindow) As String
		Dim control As IControl = CType(win, IControl)
		If control.ToolTip Is Nothing Then
			Return String.Empty
		Else
			' CStr converts the stored ToolTip value to a String.
			Return CStr(control.ToolTip)
		End If
	End Function

	''' <summary>
	''' Returns True for every window, including ones never passed to AddTool.
	''' </summary>
	Public Shared Function IsTool(ByVal win As ISalWindow) As Boolean
		Return True
	End Function

	Public Shared Function SetStatusText(ByVal win As ISalWindow, ByVal text As String) As Boolean
		Dim control As IControl = CType(win, IControl)
		control.StatusText = text
		Return True
	End Function

	Public Shared Function SetTipText(ByVal win As ISalWindow, ByVal text As String) As Boolean
		Dim control As IControl = CType(win, IControl)
		control.ToolTip = text
		Return True
	End Function
End Class
End Namespace
