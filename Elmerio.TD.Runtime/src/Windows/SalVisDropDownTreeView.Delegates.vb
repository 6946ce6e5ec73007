' Declares the delegate types for the message-style events of SalVisDropDownTreeView, which
' derives from SizeablePanel and implements ISalTreeView and ISalList. Every delegate has the same
' shape: a Sub taking a single WindowsMsgEventArgs, so whoever raises an event passes all of its
' message data in that one argument. One handler method with this signature can therefore be bound
' to any of these types. Nothing here raises or subscribes to anything. These declarations only
' fix the signatures that events declared with them must use.
Option Strict Off
Option Explicit On


Imports Elmerio.TD.Wpf.Utils
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports System
Imports System.Windows
Imports System.Windows.Automation
Imports System.Windows.Controls

Namespace Windows

	Partial Public Class SalVisDropDownTreeView
		Inherits Elmerio.TD.Runtime.Wpf.Emulation.SizeablePanel
		Implements ISalTreeView, ISalList
        ''' <summary>
        ''' The delegates are nested in the class, so outside code names them as
        ''' SalVisDropDownTreeView.CornerDoubleClickEventHandler and so on. Each is a distinct type
        ''' despite the identical signatures, so an instance of one cannot be assigned to a variable
        ''' of another without wrapping it through AddressOf or a new delegate.
        ''' </summary>
        Public Delegate Sub CornerDoubleClickEventHandler(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
        Public Delegate Sub CountRowsEventHandler(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
        Public Delegate Sub CreateCompleteEventHandler(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
        Public Delegate Sub CreateEventHandler(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
        Public Delegate Sub DestroyEventHandler(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
        Public Delegate Sub DoubleClickedEventHandler(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
        Public Delegate Sub DropDownEventHandler(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
        Public Delegate Sub DropFilesEventHandler(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
        Public Delegate Sub EndCellTabEventHandler(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
        Public Delegate Sub FetchDoneEventHandler(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
        ''' <summary>
        ''' The parameter is spelled WindowsMsgargs here and on RowSetContextEventHandler. Visual
        ''' Basic names are case-insensitive, so handlers and named-argument calls treat it the same
        ''' as the others.
        ''' </summary>
        Public Delegate Sub FetchRowDoneEventHandler(ByVal WindowsMsgargs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
        Public Delegate Sub FetchRowEventHandler(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
        Public Delegate Sub FieldEditEventHandler(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
        Public Delegate Sub HelpEventHandler(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
        Public Delegate Sub KillFocusEventHandler(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
        Public Delegate Sub PrintEventHandler(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
        Public Delegate Sub ReportFetchInitEventHandler(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
        Public Delegate Sub ReportFetchNextEventHandler(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
        Public Delegate Sub ReportFinishEventHandler(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
        Public Delegate Sub ReportNotifyEventHandler(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
        Public Delegate Sub ReportStartEventHandler(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
        Public Delegate Sub RowHeaderClickEventHandler(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
        Public Delegate Sub RowHeaderDoubleClickEventHandler(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
        Public Delegate Sub RowSetContextEventHandler(ByVal WindowsMsgargs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
        Public Delegate Sub RowValidateEventHandler(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
        Public Delegate Sub ScrollBarEventHandler(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
        Public Delegate Sub SetFocusEventHandler(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
        Public Delegate Sub SqlErrorEventHandler(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
        Public Delegate Sub TimerEventHandler(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
        Public Delegate Sub UserEventEventHandler(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
        Public Delegate Sub ValidateEventHandler(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
        Public Delegate Sub WMMouseMoveEventHandler(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
	End Class
End Namespace

''' <summary>
''' The class is declared after End Namespace, so it sits in the project's root namespace rather
''' than in Windows. Being Friend and empty, it is visible only inside this assembly and has no
''' members.
''' </summary>
Friend Class RootNamespaceType

End Class
