Imports System.Runtime.InteropServices

''' <summary>
''' Base class from which all VAB-specific ActiveX wrappers are derived.
''' Contains code that controls exception handling.
''' </summary>
Public Class SalActiveX

	' True if we are to display a message box for any exceptions caught.
	' This should be set to false for production release . . . .
	Private Shared mbAutoErrorMode As Boolean


	''' <summary>
	''' Gets or sets a bool that indicates whether HandleErr() should automically display a message to the user, similar
	''' to SAL's auto error trap.
	''' </summary>
	Public Shared Property AutoErrorMode() As Boolean
		Get
			Return mbAutoErrorMode
		End Get
		Set(ByVal Value As Boolean)
			mbAutoErrorMode = Value
		End Set
	End Property


	''' <summary>
	''' Static exception handler for all ActiveX wrapper classes.  By default, it
	''' swallows the exception, simulating VBA's similar lack-of-handler behavior.
	''' Can be turned on to display errors if necessary.
	''' </summary>
	''' <param name="axException">The Exception to be handled.</param>
	Public Shared Function HandleErr(ByVal axException As Exception) As Boolean
		' Off by default, since a Shared Boolean starts False; the exception is then only
		' traced.
		If mbAutoErrorMode Then
			If TypeOf axException Is COMException Then
				' For a COMException the HRESULT from ErrorCode is added on its own line after
				' the message.
				Flat.Sal.ShowError(axException.Message + ControlChars.NewLine + "HRESULT=" + CType(axException, COMException).ErrorCode.ToString, "Exception raised by ActiveX control")
			Else
				Flat.Sal.ShowError(axException.Message, "Exception raised by ActiveX control")
			End If
		End If
		' Written in both modes, so the error is logged even when nothing is shown.
		SalTrace.WriteLine("SalActiveX", "HandleErr", axException.Message, TraceLevel.Error)
		' Always False, whether or not a message was displayed.
		Return False
	End Function 'handler
End Class 'SalActiveX
