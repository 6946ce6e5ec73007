' Carries a message that PromptForAbort shows in a Yes/No box with a "Close Application?" line
' appended; Yes throws SalQuitException, and No returns normally.
Imports System.Windows.Forms
Imports Elmerio.TD.Runtime.Flat

Public Class SqlPromptAbortException
	Inherits Exception

	Private _title As String
	Private _message As String

	Public Sub New(ByRef message As String)
		_message = message
		_title = "SqlWindows"
	End Sub

	Public Sub PromptForAbort()
		If MessageBox.Show(_message & vbCr _
											& "Close Application?", _
										_title, _
										MessageBoxButtons.YesNo) = DialogResult.Yes Then
			Throw New SalQuitException
		End If
	End Sub
End Class
