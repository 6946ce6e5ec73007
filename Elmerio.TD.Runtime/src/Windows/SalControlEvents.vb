Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows

' The message events of the controls the compiler names by their own class: its IL attaches a
' handler through add_<Event>(<Class>/<Event>EventHandler), so each class declares the events
' and their delegate types itself. SalMessageDispatch raises the events of the most derived
' class that declares them.

Partial Public Class SalCheckBox
    ''' <summary>
    ''' Each event is paired with a nested delegate type. The delegate's name is the event name plus
    ''' EventHandler, so ActivateForm gets ActivateFormEventHandler and UserEvent gets
    ''' UserEventEventHandler, with the word doubled. Callers that are already built name the
    ''' delegate by exactly that pattern inside this class. Renaming the event or the delegate, or
    ''' moving the delegate out of the class, still compiles here. Those callers then fail when
    ''' their code is loaded, with a missing type or member error.
    ''' </summary>
    Public Shadows Delegate Sub ActivateFormEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' VB does not allow an event to be Overridable, so Shadows is the only way for this class to
    ''' declare its own event under a name a base type may also use. Shadows hides by name, not by
    ''' signature. If any inherited member of any kind is called ActivateForm, a reference typed as
    ''' SalCheckBox no longer reaches it; the code must first cast to the base type or use MyBase.
    ''' </summary>
    Public Shadows Event ActivateForm As ActivateFormEventHandler
    ''' <summary>
    ''' This nested delegate is its own type, even where another type declares a delegate with the
    ''' same name and signature. A base class's AnyEditEventHandler or
    ''' SalRadioButton.AnyEditEventHandler cannot be assigned to this one directly. AddHandler with
    ''' AddressOf or a lambda builds the right type on its own. An existing delegate instance of
    ''' another type must be wrapped, as in New SalCheckBox.AnyEditEventHandler(AddressOf
    ''' other.Invoke).
    ''' </summary>
    Public Shadows Delegate Sub AnyEditEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' VB keeps the subscribers of a declared event in a private field named after it plus Event,
    ''' here AnyEditEvent, which starts as Nothing. Because this declaration shadows and does not
    ''' override, that field is separate from any list a base type keeps for an event of the same
    ''' name. Handlers stored in one list are never called by a raise on the other.
    ''' </summary>
    Public Shadows Event AnyEdit As AnyEditEventHandler
    Public Shadows Delegate Sub AppExitEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' AddHandler picks the event by the static type of the expression, not the runtime type of the
    ''' object. If chk is declared As SalCheckBox, AddHandler chk.AppExit binds to this event. If
    ''' the same object sits in a variable of a base type, it binds to the base type's event
    ''' instead. By the dispatch rule stated at the top of the file, that base event is not the one
    ''' raised for this class.
    ''' </summary>
    Public Shadows Event AppExit As AppExitEventHandler
    Public Shadows Delegate Sub AppStartupEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' Handles clauses follow the same rule as AddHandler. The declared type of the WithEvents
    ''' field decides which AppStartup a Sub with Handles field.AppStartup attaches to. A form's
    ''' handler reaches this event only when that field is declared as SalCheckBox or as a type
    ''' derived from it.
    ''' </summary>
    Public Shadows Event AppStartup As AppStartupEventHandler
    Public Shadows Delegate Sub CaptionDoubleClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' Under VB's relaxed delegate conversion, a handler for CaptionDoubleClick may take one
    ''' parameter of type WindowsMsgEventArgs, or of a type it widens to such as Object. It may also
    ''' take no parameters at all. In those relaxed cases AddressOf builds a hidden wrapper, so
    ''' RemoveHandler with AddressOf of the same method creates a different wrapper and does not
    ''' detach it. Keep the delegate in a variable and remove that.
    ''' </summary>
    Public Shadows Event CaptionDoubleClick As CaptionDoubleClickEventHandler
    Public Shadows Delegate Sub ClickedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' Clicked holds a multicast list: a raise runs the handlers one after another, in the order
    ''' they were added, on the thread that raises. If one handler throws, the exception goes back
    ''' to the raiser and the handlers after it do not run. A raiser that must reach every handler
    ''' has to walk GetInvocationList itself and catch per handler.
    ''' </summary>
    Public Shadows Event Clicked As ClickedEventHandler
    Public Shadows Delegate Sub CloseFormEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' Adding the same handler twice makes it run twice per raise. One RemoveHandler takes out a
    ''' single copy, the one added last. Removing a handler that was never added changes nothing and
    ''' does not throw. A form that may subscribe to CloseForm more than once should guard against
    ''' this itself.
    ''' </summary>
    Public Shadows Event CloseForm As CloseFormEventHandler
    Public Shadows Delegate Sub CreateEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' RemoveHandler finds its match by target object and method. AddressOf form.OnCreate used in
    ''' both AddHandler and RemoveHandler gives equal delegates, so removal works. A lambda written
    ''' out again in RemoveHandler is a different method from the one added, so it matches nothing
    ''' and the original stays subscribed.
    ''' </summary>
    Public Shadows Event Create As CreateEventHandler
    Public Shadows Delegate Sub CreateCompleteEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' Each handler in the list keeps a strong reference to its target object. A form subscribed to
    ''' CreateComplete therefore stays reachable for as long as this control is, until RemoveHandler
    ''' takes it out or the control itself becomes unreachable.
    ''' </summary>
    Public Shadows Event CreateComplete As CreateCompleteEventHandler
    Public Shadows Delegate Sub ColumnSelectClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' RaiseEvent ColumnSelectClick compiles only inside SalCheckBox, including any other Partial
    ''' declaration of it. Other types, derived classes included, cannot use RaiseEvent on it. When
    ''' there are no subscribers, RaiseEvent does nothing, because VB checks the backing field for
    ''' Nothing before invoking.
    ''' </summary>
    Public Shadows Event ColumnSelectClick As ColumnSelectClickEventHandler
    Public Shadows Delegate Sub ContextMenuClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' The parameter is ByVal. Assigning a new object to WindowsMsgArgs inside a handler changes
    ''' only that handler's local copy. The next handler and the raiser still get the object that
    ''' was passed in. Only changes made through that object's own members can travel between
    ''' handlers, and only if WindowsMsgEventArgs is a reference type.
    ''' </summary>
    Public Shadows Event ContextMenuClick As ContextMenuClickEventHandler
    Public Shadows Delegate Sub CornerClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' Names such as CornerClick, RowHeaderClick and FetchRow are declared on a check box as well.
    ''' The list of pairs in this class is repeated, with the same names in the same order, in each
    ''' class below. To add or drop an event, change every class in the same way, and keep each
    ''' event next to its own delegate, named by the pattern above.
    ''' </summary>
    Public Shadows Event CornerClick As CornerClickEventHandler
    Public Shadows Delegate Sub CornerDoubleClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' SalCheckBox is Partial, so these declarations merge with its other parts. VB names are
    ''' case-insensitive, so a member called CornerDoubleClick or cornerdoubleclickeventhandler
    ''' anywhere else in the class is a duplicate-declaration error. A member of that name in a base
    ''' type compiles, but it is hidden here by Shadows.
    ''' </summary>
    Public Shadows Event CornerDoubleClick As CornerDoubleClickEventHandler
    Public Shadows Delegate Sub CountRowsEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' If a member here ever needs logic on add or remove, it can be rewritten as a Custom Event
    ''' with the same delegate type. That keeps add_CountRows taking CountRowsEventHandler, so
    ''' compiled callers still bind. A Custom Event needs its own RaiseEvent block for RaiseEvent to
    ''' work, and it no longer has a CountRowsEvent field.
    ''' </summary>
    Public Shadows Event CountRows As CountRowsEventHandler
    Public Shadows Delegate Sub DestroyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' A class derived from SalCheckBox inherits Destroy and the rest unless it shadows them again.
    ''' If it does redeclare one with Shadows, subscribers split once more: each handler sits on
    ''' whichever declaration matched the static type used when it was added.
    ''' </summary>
    Public Shadows Event Destroy As DestroyEventHandler
    Public Shadows Delegate Sub DockEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' Shadows hides every inherited member that shares the name, whatever its kind. So if a base
    ''' type has a Dock property, code such as chk.Dock = value with chk typed as SalCheckBox refers
    ''' to this event and does not compile. The property is still reachable through CType(chk,
    ''' BaseType).Dock, or through MyBase.Dock inside the class.
    ''' </summary>
    Public Shadows Event Dock As DockEventHandler
    Public Shadows Delegate Sub DockChangeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DockChange As DockChangeEventHandler
    Public Shadows Delegate Sub DockResizeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DockResize As DockResizeEventHandler
    Public Shadows Delegate Sub DockResizeNotifyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DockResizeNotify As DockResizeNotifyEventHandler
    Public Shadows Delegate Sub DoubleClickedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DoubleClicked As DoubleClickedEventHandler
    Public Shadows Delegate Sub DragDroppedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' An event cannot be reached by late binding. AddHandler needs the event at compile time, so a
    ''' variable typed As Object cannot subscribe to DragDropped, even with Option Strict Off. Cast
    ''' the variable to SalCheckBox first, which also binds the handler to this declaration and not
    ''' to a base one.
    ''' </summary>
    Public Shadows Event DragDropped As DragDroppedEventHandler
    Public Shadows Delegate Sub DragEnterEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragEnter As DragEnterEventHandler
    Public Shadows Delegate Sub DroppingDownEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DroppingDown As DroppingDownEventHandler
    Public Shadows Delegate Sub DropFilesEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DropFiles As DropFilesEventHandler
    Public Shadows Delegate Sub EndCellTabEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event EndCellTab As EndCellTabEventHandler
    Public Shadows Delegate Sub FieldEditEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event FieldEdit As FieldEditEventHandler
    Public Shadows Delegate Sub FetchDoneEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event FetchDone As FetchDoneEventHandler
    Public Shadows Delegate Sub FetchRowEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event FetchRow As FetchRowEventHandler
    Public Shadows Delegate Sub FetchRowDoneEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event FetchRowDone As FetchRowDoneEventHandler
    Public Shadows Delegate Sub HelpEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' Inside SalCheckBox's own code, an unqualified Help resolves to this event. Calling an
    ''' inherited member of the same name from inside the class therefore needs MyBase.Help, or a
    ''' cast through Me to the base type.
    ''' </summary>
    Public Shadows Event Help As HelpEventHandler
    Public Shadows Delegate Sub KillFocusEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event KillFocus As KillFocusEventHandler
    Public Shadows Delegate Sub PrintEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' As with Help, an unqualified Print inside this class means the event. Any inherited Print
    ''' has to be called through MyBase or a cast to the base type, from inside the class and from
    ''' outside it.
    ''' </summary>
    Public Shadows Event Print As PrintEventHandler
    Public Shadows Delegate Sub ReportStartEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportStart As ReportStartEventHandler
    Public Shadows Delegate Sub ReportFetchInitEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportFetchInit As ReportFetchInitEventHandler
    Public Shadows Delegate Sub ReportFetchNextEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportFetchNext As ReportFetchNextEventHandler
    Public Shadows Delegate Sub ReportFinishEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportFinish As ReportFinishEventHandler
    Public Shadows Delegate Sub ReportNotifyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportNotify As ReportNotifyEventHandler
    Public Shadows Delegate Sub RowHeaderClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RowHeaderClick As RowHeaderClickEventHandler
    Public Shadows Delegate Sub RowHeaderDoubleClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RowHeaderDoubleClick As RowHeaderDoubleClickEventHandler
    Public Shadows Delegate Sub RowValidateEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RowValidate As RowValidateEventHandler
    Public Shadows Delegate Sub RowSetContextEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RowSetContext As RowSetContextEventHandler
    Public Shadows Delegate Sub ScrollBarEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ScrollBar As ScrollBarEventHandler
    Public Shadows Delegate Sub SetFocusEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event SetFocus As SetFocusEventHandler
    Public Shadows Delegate Sub SqlErrorEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event SqlError As SqlErrorEventHandler
    Public Shadows Delegate Sub TimerEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' An unqualified Timer in SalCheckBox's own code finds this event first, before names that
    ''' come from the class's base types.
    ''' </summary>
    Public Shadows Event Timer As TimerEventHandler
    Public Shadows Delegate Sub ValidateEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' VB requires the delegate of an event to be a Sub, so no handler can return a value to the
    ''' code that raises Validate. Any outcome a handler reports, such as a pass or fail, has to be
    ''' carried through the WindowsMsgEventArgs object it receives.
    ''' </summary>
    Public Shadows Event Validate As ValidateEventHandler
    Public Shadows Delegate Sub CustControlCmdEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CustControlCmd As CustControlCmdEventHandler
    Public Shadows Delegate Sub DragCanAutoStartEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragCanAutoStart As DragCanAutoStartEventHandler
    Public Shadows Delegate Sub DragStartEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragStart As DragStartEventHandler
    Public Shadows Delegate Sub DragEndEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragEnd As DragEndEventHandler
    Public Shadows Delegate Sub DragNotifyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragNotify As DragNotifyEventHandler
    Public Shadows Delegate Sub DragExitEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragExit As DragExitEventHandler
    Public Shadows Delegate Sub DragMoveEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragMove As DragMoveEventHandler
    Public Shadows Delegate Sub TabChangeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event TabChange As TabChangeEventHandler
    Public Shadows Delegate Sub RTFFileModifiedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RTFFileModified As RTFFileModifiedEventHandler
    Public Shadows Delegate Sub RTFFileExistsEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RTFFileExists As RTFFileExistsEventHandler
    Public Shadows Delegate Sub NavResizeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavResize As NavResizeEventHandler
    Public Shadows Delegate Sub ItemExpandedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ItemExpanded As ItemExpandedEventHandler
    Public Shadows Delegate Sub ItemCollapsedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ItemCollapsed As ItemCollapsedEventHandler
    Public Shadows Delegate Sub NavGroupExpandedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavGroupExpanded As NavGroupExpandedEventHandler
    Public Shadows Delegate Sub NavGroupCollapsedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavGroupCollapsed As NavGroupCollapsedEventHandler
    Public Shadows Delegate Sub NavChangeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavChange As NavChangeEventHandler
    Public Shadows Delegate Sub XMLRowDoneEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event XMLRowDone As XMLRowDoneEventHandler
    Public Shadows Delegate Sub WPFEventEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event WPFEvent As WPFEventEventHandler
    Public Shadows Delegate Sub NetExceptionEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NetException As NetExceptionEventHandler
    Public Shadows Delegate Sub UserEventEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' Through reflection, typeof(SalCheckBox).GetEvent("UserEvent") finds this declaration, and
    ''' the delegate type appears with the full name SalCheckBox+UserEventEventHandler, using the
    ''' nested-type separator. EventInfo.AddEventHandler accepts only a delegate of exactly that
    ''' type. Delegate.CreateDelegate(evt.EventHandlerType, target, method) builds one from a method
    ''' chosen at run time.
    ''' </summary>
    Public Shadows Event UserEvent As UserEventEventHandler
End Class

Partial Public Class SalRadioButton
    ''' <summary>
    ''' The pairs repeat SalCheckBox's names and order, but every type here is new:
    ''' SalRadioButton.ActivateFormEventHandler and SalCheckBox.ActivateFormEventHandler are
    ''' unrelated types with the same signature. One method can handle both controls, because
    ''' AddHandler with AddressOf builds the delegate each one needs. A delegate instance already
    ''' stored for one control cannot be passed to the other's event without wrapping.
    ''' </summary>
    Public Shadows Delegate Sub ActivateFormEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' The subscriber list of ActivateForm on a radio button is stored separately for each
    ''' instance. Two SalRadioButton objects share no handlers, and attaching to one does not attach
    ''' to its neighbours in a group.
    ''' </summary>
    Public Shadows Event ActivateForm As ActivateFormEventHandler
    Public Shadows Delegate Sub AnyEditEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event AnyEdit As AnyEditEventHandler
    Public Shadows Delegate Sub AppExitEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event AppExit As AppExitEventHandler
    Public Shadows Delegate Sub AppStartupEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event AppStartup As AppStartupEventHandler
    Public Shadows Delegate Sub CaptionDoubleClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CaptionDoubleClick As CaptionDoubleClickEventHandler
    Public Shadows Delegate Sub ClickedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' The delegate passes only WindowsMsgArgs, with no sender parameter. A handler that several
    ''' radio buttons share for Clicked cannot learn from the call itself which control raised it.
    ''' It must find that out from the argument object, or each control must get its own lambda that
    ''' captures the control it belongs to.
    ''' </summary>
    Public Shadows Event Clicked As ClickedEventHandler
    Public Shadows Delegate Sub CloseFormEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CloseForm As CloseFormEventHandler
    Public Shadows Delegate Sub CreateEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' Subscribing to Create needs a live SalRadioButton object, so handlers can only be attached
    ''' after construction. A raise that happens before AddHandler runs reaches nobody, because the
    ''' list is still Nothing.
    ''' </summary>
    Public Shadows Event Create As CreateEventHandler
    Public Shadows Delegate Sub CreateCompleteEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CreateComplete As CreateCompleteEventHandler
    Public Shadows Delegate Sub ColumnSelectClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ColumnSelectClick As ColumnSelectClickEventHandler
    Public Shadows Delegate Sub ContextMenuClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ContextMenuClick As ContextMenuClickEventHandler
    Public Shadows Delegate Sub CornerClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CornerClick As CornerClickEventHandler
    Public Shadows Delegate Sub CornerDoubleClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CornerDoubleClick As CornerDoubleClickEventHandler
    Public Shadows Delegate Sub CountRowsEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CountRows As CountRowsEventHandler
    Public Shadows Delegate Sub DestroyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' Delegates are immutable, and VB copies the event field before it invokes. A handler that
    ''' calls RemoveHandler on Destroy while Destroy is being raised does not change the current
    ''' raise. Every handler that was in the list when the raise began still runs, and the removal
    ''' counts from the next raise.
    ''' </summary>
    Public Shadows Event Destroy As DestroyEventHandler
    Public Shadows Delegate Sub DockEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Dock As DockEventHandler
    Public Shadows Delegate Sub DockChangeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DockChange As DockChangeEventHandler
    Public Shadows Delegate Sub DockResizeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DockResize As DockResizeEventHandler
    Public Shadows Delegate Sub DockResizeNotifyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DockResizeNotify As DockResizeNotifyEventHandler
    Public Shadows Delegate Sub DoubleClickedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DoubleClicked As DoubleClickedEventHandler
    Public Shadows Delegate Sub DragDroppedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragDropped As DragDroppedEventHandler
    Public Shadows Delegate Sub DragEnterEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragEnter As DragEnterEventHandler
    Public Shadows Delegate Sub DroppingDownEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DroppingDown As DroppingDownEventHandler
    Public Shadows Delegate Sub DropFilesEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DropFiles As DropFilesEventHandler
    Public Shadows Delegate Sub EndCellTabEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event EndCellTab As EndCellTabEventHandler
    Public Shadows Delegate Sub FieldEditEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' The same snapshot rule applies when adding. A handler that attaches another handler to
    ''' FieldEdit while FieldEdit is running does not get the new one called in the current raise,
    ''' only in later ones.
    ''' </summary>
    Public Shadows Event FieldEdit As FieldEditEventHandler
    Public Shadows Delegate Sub FetchDoneEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event FetchDone As FetchDoneEventHandler
    Public Shadows Delegate Sub FetchRowEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event FetchRow As FetchRowEventHandler
    Public Shadows Delegate Sub FetchRowDoneEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event FetchRowDone As FetchRowDoneEventHandler
    Public Shadows Delegate Sub HelpEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Help As HelpEventHandler
    Public Shadows Delegate Sub KillFocusEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event KillFocus As KillFocusEventHandler
    Public Shadows Delegate Sub PrintEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Print As PrintEventHandler
    Public Shadows Delegate Sub ReportStartEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportStart As ReportStartEventHandler
    Public Shadows Delegate Sub ReportFetchInitEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportFetchInit As ReportFetchInitEventHandler
    Public Shadows Delegate Sub ReportFetchNextEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportFetchNext As ReportFetchNextEventHandler
    Public Shadows Delegate Sub ReportFinishEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportFinish As ReportFinishEventHandler
    Public Shadows Delegate Sub ReportNotifyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportNotify As ReportNotifyEventHandler
    Public Shadows Delegate Sub RowHeaderClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RowHeaderClick As RowHeaderClickEventHandler
    Public Shadows Delegate Sub RowHeaderDoubleClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RowHeaderDoubleClick As RowHeaderDoubleClickEventHandler
    Public Shadows Delegate Sub RowValidateEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RowValidate As RowValidateEventHandler
    Public Shadows Delegate Sub RowSetContextEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RowSetContext As RowSetContextEventHandler
    Public Shadows Delegate Sub ScrollBarEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ScrollBar As ScrollBarEventHandler
    Public Shadows Delegate Sub SetFocusEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' With a WithEvents field, assigning a new SalRadioButton to it moves every Handles-bound
    ''' handler, SetFocus included, from the old object to the new one. Setting the field to Nothing
    ''' detaches them. Attachments made with AddHandler do not move this way and stay on the old
    ''' object until RemoveHandler runs.
    ''' </summary>
    Public Shadows Event SetFocus As SetFocusEventHandler
    Public Shadows Delegate Sub SqlErrorEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event SqlError As SqlErrorEventHandler
    Public Shadows Delegate Sub TimerEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' Inside SalRadioButton, an unqualified Timer names this event, so any inherited member called
    ''' Timer needs MyBase or a cast. Outside the class, Timer reached through a
    ''' SalRadioButton-typed reference is likewise this event.
    ''' </summary>
    Public Shadows Event Timer As TimerEventHandler
    Public Shadows Delegate Sub ValidateEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Validate As ValidateEventHandler
    Public Shadows Delegate Sub CustControlCmdEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CustControlCmd As CustControlCmdEventHandler
    Public Shadows Delegate Sub DragCanAutoStartEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragCanAutoStart As DragCanAutoStartEventHandler
    Public Shadows Delegate Sub DragStartEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragStart As DragStartEventHandler
    Public Shadows Delegate Sub DragEndEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragEnd As DragEndEventHandler
    Public Shadows Delegate Sub DragNotifyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragNotify As DragNotifyEventHandler
    Public Shadows Delegate Sub DragExitEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragExit As DragExitEventHandler
    Public Shadows Delegate Sub DragMoveEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragMove As DragMoveEventHandler
    Public Shadows Delegate Sub TabChangeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event TabChange As TabChangeEventHandler
    Public Shadows Delegate Sub RTFFileModifiedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RTFFileModified As RTFFileModifiedEventHandler
    Public Shadows Delegate Sub RTFFileExistsEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RTFFileExists As RTFFileExistsEventHandler
    Public Shadows Delegate Sub NavResizeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavResize As NavResizeEventHandler
    Public Shadows Delegate Sub ItemExpandedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ItemExpanded As ItemExpandedEventHandler
    Public Shadows Delegate Sub ItemCollapsedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ItemCollapsed As ItemCollapsedEventHandler
    Public Shadows Delegate Sub NavGroupExpandedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavGroupExpanded As NavGroupExpandedEventHandler
    Public Shadows Delegate Sub NavGroupCollapsedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavGroupCollapsed As NavGroupCollapsedEventHandler
    Public Shadows Delegate Sub NavChangeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavChange As NavChangeEventHandler
    Public Shadows Delegate Sub XMLRowDoneEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event XMLRowDone As XMLRowDoneEventHandler
    Public Shadows Delegate Sub WPFEventEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event WPFEvent As WPFEventEventHandler
    Public Shadows Delegate Sub NetExceptionEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NetException As NetExceptionEventHandler
    Public Shadows Delegate Sub UserEventEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' For a radio button too, UserEvent's delegate is UserEventEventHandler with the doubled word.
    ''' Code that builds delegate names as event name plus EventHandler, as the IL does, must not
    ''' drop the repeated Event.
    ''' </summary>
    Public Shadows Event UserEvent As UserEventEventHandler
End Class

Partial Public Class SalPictureBox
    ''' <summary>
    ''' SalPictureBox declares the same pairs as the classes above. Which of them the dispatcher
    ''' raises for a picture box is decided by the dispatcher, not here. A subscription to one that
    ''' is never raised costs only its place in the list, but that place still keeps the handler's
    ''' target alive.
    ''' </summary>
    Public Shadows Delegate Sub ActivateFormEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' A field-like event takes one reference-sized field per instance, even when it has no
    ''' subscribers. Each SalPictureBox object therefore carries one field for each event declared
    ''' here, plus any fields kept by events of the same names in its base types.
    ''' </summary>
    Public Shadows Event ActivateForm As ActivateFormEventHandler
    Public Shadows Delegate Sub AnyEditEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event AnyEdit As AnyEditEventHandler
    Public Shadows Delegate Sub AppExitEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event AppExit As AppExitEventHandler
    Public Shadows Delegate Sub AppStartupEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event AppStartup As AppStartupEventHandler
    Public Shadows Delegate Sub CaptionDoubleClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CaptionDoubleClick As CaptionDoubleClickEventHandler
    Public Shadows Delegate Sub ClickedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' Clicked here and Clicked in the check box and radio button classes are separate members of
    ''' separate types. A helper that must subscribe to Clicked on controls of several of these
    ''' classes needs one AddHandler per static type. No single typed call covers them all, since
    ''' they share no declaration.
    ''' </summary>
    Public Shadows Event Clicked As ClickedEventHandler
    Public Shadows Delegate Sub CloseFormEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CloseForm As CloseFormEventHandler
    Public Shadows Delegate Sub CreateEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Create As CreateEventHandler
    Public Shadows Delegate Sub CreateCompleteEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CreateComplete As CreateCompleteEventHandler
    Public Shadows Delegate Sub ColumnSelectClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ColumnSelectClick As ColumnSelectClickEventHandler
    Public Shadows Delegate Sub ContextMenuClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ContextMenuClick As ContextMenuClickEventHandler
    Public Shadows Delegate Sub CornerClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CornerClick As CornerClickEventHandler
    Public Shadows Delegate Sub CornerDoubleClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CornerDoubleClick As CornerDoubleClickEventHandler
    Public Shadows Delegate Sub CountRowsEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CountRows As CountRowsEventHandler
    Public Shadows Delegate Sub DestroyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' After the control is destroyed, the handlers in its Destroy list and in the other lists stay
    ''' there until RemoveHandler runs or the control becomes unreachable. If the control is kept
    ''' alive, for example in a collection, every subscribed form stays alive with it.
    ''' </summary>
    Public Shadows Event Destroy As DestroyEventHandler
    Public Shadows Delegate Sub DockEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' As in SalCheckBox, Dock declared with Shadows hides any inherited Dock member of another
    ''' kind. Layout code that sets docking through a SalPictureBox-typed reference must cast to the
    ''' base type first.
    ''' </summary>
    Public Shadows Event Dock As DockEventHandler
    Public Shadows Delegate Sub DockChangeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DockChange As DockChangeEventHandler
    Public Shadows Delegate Sub DockResizeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DockResize As DockResizeEventHandler
    Public Shadows Delegate Sub DockResizeNotifyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DockResizeNotify As DockResizeNotifyEventHandler
    Public Shadows Delegate Sub DoubleClickedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DoubleClicked As DoubleClickedEventHandler
    Public Shadows Delegate Sub DragDroppedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragDropped As DragDroppedEventHandler
    Public Shadows Delegate Sub DragEnterEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragEnter As DragEnterEventHandler
    Public Shadows Delegate Sub DroppingDownEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DroppingDown As DroppingDownEventHandler
    Public Shadows Delegate Sub DropFilesEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DropFiles As DropFilesEventHandler
    Public Shadows Delegate Sub EndCellTabEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event EndCellTab As EndCellTabEventHandler
    Public Shadows Delegate Sub FieldEditEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event FieldEdit As FieldEditEventHandler
    Public Shadows Delegate Sub FetchDoneEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event FetchDone As FetchDoneEventHandler
    Public Shadows Delegate Sub FetchRowEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event FetchRow As FetchRowEventHandler
    Public Shadows Delegate Sub FetchRowDoneEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event FetchRowDone As FetchRowDoneEventHandler
    Public Shadows Delegate Sub HelpEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Help As HelpEventHandler
    Public Shadows Delegate Sub KillFocusEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event KillFocus As KillFocusEventHandler
    Public Shadows Delegate Sub PrintEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' Print on SalPictureBox is an event, so code holding a SalPictureBox reference can only
    ''' AddHandler or RemoveHandler it. Calling pic.Print(...) as a method does not compile; an
    ''' inherited Print member needs a cast.
    ''' </summary>
    Public Shadows Event Print As PrintEventHandler
    Public Shadows Delegate Sub ReportStartEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportStart As ReportStartEventHandler
    Public Shadows Delegate Sub ReportFetchInitEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportFetchInit As ReportFetchInitEventHandler
    Public Shadows Delegate Sub ReportFetchNextEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportFetchNext As ReportFetchNextEventHandler
    Public Shadows Delegate Sub ReportFinishEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportFinish As ReportFinishEventHandler
    Public Shadows Delegate Sub ReportNotifyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportNotify As ReportNotifyEventHandler
    Public Shadows Delegate Sub RowHeaderClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RowHeaderClick As RowHeaderClickEventHandler
    Public Shadows Delegate Sub RowHeaderDoubleClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RowHeaderDoubleClick As RowHeaderDoubleClickEventHandler
    Public Shadows Delegate Sub RowValidateEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RowValidate As RowValidateEventHandler
    Public Shadows Delegate Sub RowSetContextEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RowSetContext As RowSetContextEventHandler
    Public Shadows Delegate Sub ScrollBarEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ScrollBar As ScrollBarEventHandler
    Public Shadows Delegate Sub SetFocusEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event SetFocus As SetFocusEventHandler
    Public Shadows Delegate Sub SqlErrorEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event SqlError As SqlErrorEventHandler
    Public Shadows Delegate Sub TimerEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Timer As TimerEventHandler
    Public Shadows Delegate Sub ValidateEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' Validate gives no way for a handler's return value to reach the raiser. Several handlers on
    ''' the same picture box can each record a result only through the shared WindowsMsgArgs object,
    ''' so the one that runs last writes last.
    ''' </summary>
    Public Shadows Event Validate As ValidateEventHandler
    Public Shadows Delegate Sub CustControlCmdEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CustControlCmd As CustControlCmdEventHandler
    Public Shadows Delegate Sub DragCanAutoStartEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragCanAutoStart As DragCanAutoStartEventHandler
    Public Shadows Delegate Sub DragStartEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragStart As DragStartEventHandler
    Public Shadows Delegate Sub DragEndEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragEnd As DragEndEventHandler
    Public Shadows Delegate Sub DragNotifyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragNotify As DragNotifyEventHandler
    Public Shadows Delegate Sub DragExitEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragExit As DragExitEventHandler
    Public Shadows Delegate Sub DragMoveEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragMove As DragMoveEventHandler
    Public Shadows Delegate Sub TabChangeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event TabChange As TabChangeEventHandler
    Public Shadows Delegate Sub RTFFileModifiedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RTFFileModified As RTFFileModifiedEventHandler
    Public Shadows Delegate Sub RTFFileExistsEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RTFFileExists As RTFFileExistsEventHandler
    Public Shadows Delegate Sub NavResizeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavResize As NavResizeEventHandler
    Public Shadows Delegate Sub ItemExpandedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ItemExpanded As ItemExpandedEventHandler
    Public Shadows Delegate Sub ItemCollapsedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ItemCollapsed As ItemCollapsedEventHandler
    Public Shadows Delegate Sub NavGroupExpandedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavGroupExpanded As NavGroupExpandedEventHandler
    Public Shadows Delegate Sub NavGroupCollapsedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavGroupCollapsed As NavGroupCollapsedEventHandler
    Public Shadows Delegate Sub NavChangeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavChange As NavChangeEventHandler
    Public Shadows Delegate Sub XMLRowDoneEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event XMLRowDone As XMLRowDoneEventHandler
    Public Shadows Delegate Sub WPFEventEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event WPFEvent As WPFEventEventHandler
    Public Shadows Delegate Sub NetExceptionEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NetException As NetExceptionEventHandler
    Public Shadows Delegate Sub UserEventEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' EventInfo.RemoveEventHandler on SalPictureBox's UserEvent matches by target and method, just
    ''' like RemoveHandler. A delegate built again with CreateDelegate from the same target and
    ''' method removes the earlier one.
    ''' </summary>
    Public Shadows Event UserEvent As UserEventEventHandler
End Class

Partial Public Class SalNumericUpDown
    ''' <summary>
    ''' SalNumericUpDown repeats the same declarations. If the dispatcher raises ActivateForm for a
    ''' numeric up-down, only handlers attached through a SalNumericUpDown-typed reference receive
    ''' it. A handler attached through a base-typed variable sits on a list that the dispatch rule
    ''' at the top of the file does not raise for this class.
    ''' </summary>
    Public Shadows Delegate Sub ActivateFormEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ActivateForm As ActivateFormEventHandler
    Public Shadows Delegate Sub AnyEditEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event AnyEdit As AnyEditEventHandler
    Public Shadows Delegate Sub AppExitEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event AppExit As AppExitEventHandler
    Public Shadows Delegate Sub AppStartupEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event AppStartup As AppStartupEventHandler
    Public Shadows Delegate Sub CaptionDoubleClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CaptionDoubleClick As CaptionDoubleClickEventHandler
    Public Shadows Delegate Sub ClickedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' Because RaiseEvent stops at the first handler that throws, one failing Clicked handler on a
    ''' SalNumericUpDown keeps the later ones from running for that raise. They run again normally
    ''' on the next raise, since the list itself is unchanged.
    ''' </summary>
    Public Shadows Event Clicked As ClickedEventHandler
    Public Shadows Delegate Sub CloseFormEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CloseForm As CloseFormEventHandler
    Public Shadows Delegate Sub CreateEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Create As CreateEventHandler
    Public Shadows Delegate Sub CreateCompleteEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CreateComplete As CreateCompleteEventHandler
    Public Shadows Delegate Sub ColumnSelectClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ColumnSelectClick As ColumnSelectClickEventHandler
    Public Shadows Delegate Sub ContextMenuClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ContextMenuClick As ContextMenuClickEventHandler
    Public Shadows Delegate Sub CornerClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CornerClick As CornerClickEventHandler
    Public Shadows Delegate Sub CornerDoubleClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CornerDoubleClick As CornerDoubleClickEventHandler
    Public Shadows Delegate Sub CountRowsEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CountRows As CountRowsEventHandler
    Public Shadows Delegate Sub DestroyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' Detaching handlers in response to Destroy does not stop the current raise from reaching the
    ''' handlers still listed after them. Each one sees the same WindowsMsgArgs object in turn.
    ''' </summary>
    Public Shadows Event Destroy As DestroyEventHandler
    Public Shadows Delegate Sub DockEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Dock As DockEventHandler
    Public Shadows Delegate Sub DockChangeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DockChange As DockChangeEventHandler
    Public Shadows Delegate Sub DockResizeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DockResize As DockResizeEventHandler
    Public Shadows Delegate Sub DockResizeNotifyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DockResizeNotify As DockResizeNotifyEventHandler
    Public Shadows Delegate Sub DoubleClickedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DoubleClicked As DoubleClickedEventHandler
    Public Shadows Delegate Sub DragDroppedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragDropped As DragDroppedEventHandler
    Public Shadows Delegate Sub DragEnterEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragEnter As DragEnterEventHandler
    Public Shadows Delegate Sub DroppingDownEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DroppingDown As DroppingDownEventHandler
    Public Shadows Delegate Sub DropFilesEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DropFiles As DropFilesEventHandler
    Public Shadows Delegate Sub EndCellTabEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event EndCellTab As EndCellTabEventHandler
    Public Shadows Delegate Sub FieldEditEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event FieldEdit As FieldEditEventHandler
    Public Shadows Delegate Sub FetchDoneEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event FetchDone As FetchDoneEventHandler
    Public Shadows Delegate Sub FetchRowEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event FetchRow As FetchRowEventHandler
    Public Shadows Delegate Sub FetchRowDoneEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event FetchRowDone As FetchRowDoneEventHandler
    Public Shadows Delegate Sub HelpEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Help As HelpEventHandler
    Public Shadows Delegate Sub KillFocusEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' KillFocus and SetFocus are separate members with separate lists. A handler attached only to
    ''' KillFocus gets no call on SetFocus, and removing it from one leaves the other untouched.
    ''' </summary>
    Public Shadows Event KillFocus As KillFocusEventHandler
    Public Shadows Delegate Sub PrintEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Print As PrintEventHandler
    Public Shadows Delegate Sub ReportStartEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportStart As ReportStartEventHandler
    Public Shadows Delegate Sub ReportFetchInitEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportFetchInit As ReportFetchInitEventHandler
    Public Shadows Delegate Sub ReportFetchNextEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportFetchNext As ReportFetchNextEventHandler
    Public Shadows Delegate Sub ReportFinishEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportFinish As ReportFinishEventHandler
    Public Shadows Delegate Sub ReportNotifyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportNotify As ReportNotifyEventHandler
    Public Shadows Delegate Sub RowHeaderClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RowHeaderClick As RowHeaderClickEventHandler
    Public Shadows Delegate Sub RowHeaderDoubleClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RowHeaderDoubleClick As RowHeaderDoubleClickEventHandler
    Public Shadows Delegate Sub RowValidateEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RowValidate As RowValidateEventHandler
    Public Shadows Delegate Sub RowSetContextEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RowSetContext As RowSetContextEventHandler
    Public Shadows Delegate Sub ScrollBarEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ScrollBar As ScrollBarEventHandler
    Public Shadows Delegate Sub SetFocusEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event SetFocus As SetFocusEventHandler
    Public Shadows Delegate Sub SqlErrorEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event SqlError As SqlErrorEventHandler
    Public Shadows Delegate Sub TimerEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Timer As TimerEventHandler
    Public Shadows Delegate Sub ValidateEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' A Handles clause for Validate on a WithEvents SalNumericUpDown field is attached when an
    ''' object is assigned to the field, not when the form is created. Until that assignment, raises
    ''' on the control reach nothing from that form.
    ''' </summary>
    Public Shadows Event Validate As ValidateEventHandler
    Public Shadows Delegate Sub CustControlCmdEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CustControlCmd As CustControlCmdEventHandler
    Public Shadows Delegate Sub DragCanAutoStartEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragCanAutoStart As DragCanAutoStartEventHandler
    Public Shadows Delegate Sub DragStartEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragStart As DragStartEventHandler
    Public Shadows Delegate Sub DragEndEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragEnd As DragEndEventHandler
    Public Shadows Delegate Sub DragNotifyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragNotify As DragNotifyEventHandler
    Public Shadows Delegate Sub DragExitEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragExit As DragExitEventHandler
    Public Shadows Delegate Sub DragMoveEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragMove As DragMoveEventHandler
    Public Shadows Delegate Sub TabChangeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event TabChange As TabChangeEventHandler
    Public Shadows Delegate Sub RTFFileModifiedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RTFFileModified As RTFFileModifiedEventHandler
    Public Shadows Delegate Sub RTFFileExistsEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RTFFileExists As RTFFileExistsEventHandler
    Public Shadows Delegate Sub NavResizeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavResize As NavResizeEventHandler
    Public Shadows Delegate Sub ItemExpandedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ItemExpanded As ItemExpandedEventHandler
    Public Shadows Delegate Sub ItemCollapsedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ItemCollapsed As ItemCollapsedEventHandler
    Public Shadows Delegate Sub NavGroupExpandedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavGroupExpanded As NavGroupExpandedEventHandler
    Public Shadows Delegate Sub NavGroupCollapsedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavGroupCollapsed As NavGroupCollapsedEventHandler
    Public Shadows Delegate Sub NavChangeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavChange As NavChangeEventHandler
    Public Shadows Delegate Sub XMLRowDoneEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event XMLRowDone As XMLRowDoneEventHandler
    Public Shadows Delegate Sub WPFEventEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event WPFEvent As WPFEventEventHandler
    Public Shadows Delegate Sub NetExceptionEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NetException As NetExceptionEventHandler
    Public Shadows Delegate Sub UserEventEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' Type.GetEvents on SalNumericUpDown returns UserEvent and the other events declared here as
    ''' separate EventInfo objects. Each one's EventHandlerType is the delegate nested in this
    ''' class.
    ''' </summary>
    Public Shadows Event UserEvent As UserEventEventHandler
End Class

Partial Public Class SalListView
    ''' <summary>
    ''' SalListView carries the same pairs. Grid-style names such as RowHeaderClick and FetchRowDone
    ''' each get their own delegate type here, distinct from the ones of the same name in the other
    ''' classes.
    ''' </summary>
    Public Shadows Delegate Sub ActivateFormEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ActivateForm As ActivateFormEventHandler
    Public Shadows Delegate Sub AnyEditEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event AnyEdit As AnyEditEventHandler
    Public Shadows Delegate Sub AppExitEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event AppExit As AppExitEventHandler
    Public Shadows Delegate Sub AppStartupEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event AppStartup As AppStartupEventHandler
    Public Shadows Delegate Sub CaptionDoubleClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CaptionDoubleClick As CaptionDoubleClickEventHandler
    Public Shadows Delegate Sub ClickedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' A Sub with one Object parameter can handle Clicked on SalListView and on every class above
    ''' through relaxed conversion. Each AddHandler still produces a delegate of that class's own
    ''' ClickedEventHandler type, and because of the hidden wrapper it must be detached through a
    ''' kept variable, not through AddressOf again.
    ''' </summary>
    Public Shadows Event Clicked As ClickedEventHandler
    Public Shadows Delegate Sub CloseFormEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CloseForm As CloseFormEventHandler
    Public Shadows Delegate Sub CreateEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Create As CreateEventHandler
    Public Shadows Delegate Sub CreateCompleteEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CreateComplete As CreateCompleteEventHandler
    Public Shadows Delegate Sub ColumnSelectClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ColumnSelectClick As ColumnSelectClickEventHandler
    Public Shadows Delegate Sub ContextMenuClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ContextMenuClick As ContextMenuClickEventHandler
    Public Shadows Delegate Sub CornerClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CornerClick As CornerClickEventHandler
    Public Shadows Delegate Sub CornerDoubleClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CornerDoubleClick As CornerDoubleClickEventHandler
    Public Shadows Delegate Sub CountRowsEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CountRows As CountRowsEventHandler
    Public Shadows Delegate Sub DestroyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Destroy As DestroyEventHandler
    Public Shadows Delegate Sub DockEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Dock As DockEventHandler
    Public Shadows Delegate Sub DockChangeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DockChange As DockChangeEventHandler
    Public Shadows Delegate Sub DockResizeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DockResize As DockResizeEventHandler
    Public Shadows Delegate Sub DockResizeNotifyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DockResizeNotify As DockResizeNotifyEventHandler
    Public Shadows Delegate Sub DoubleClickedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DoubleClicked As DoubleClickedEventHandler
    Public Shadows Delegate Sub DragDroppedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragDropped As DragDroppedEventHandler
    Public Shadows Delegate Sub DragEnterEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragEnter As DragEnterEventHandler
    Public Shadows Delegate Sub DroppingDownEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DroppingDown As DroppingDownEventHandler
    Public Shadows Delegate Sub DropFilesEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DropFiles As DropFilesEventHandler
    Public Shadows Delegate Sub EndCellTabEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event EndCellTab As EndCellTabEventHandler
    Public Shadows Delegate Sub FieldEditEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event FieldEdit As FieldEditEventHandler
    Public Shadows Delegate Sub FetchDoneEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event FetchDone As FetchDoneEventHandler
    Public Shadows Delegate Sub FetchRowEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' Any state that handlers of FetchRow need to share, such as a running count, is not kept by
    ''' the event itself. The event holds nothing but its subscriber list, so that state must live
    ''' in the handlers' own objects or in the argument object.
    ''' </summary>
    Public Shadows Event FetchRow As FetchRowEventHandler
    Public Shadows Delegate Sub FetchRowDoneEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event FetchRowDone As FetchRowDoneEventHandler
    Public Shadows Delegate Sub HelpEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Help As HelpEventHandler
    Public Shadows Delegate Sub KillFocusEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event KillFocus As KillFocusEventHandler
    Public Shadows Delegate Sub PrintEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Print As PrintEventHandler
    Public Shadows Delegate Sub ReportStartEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportStart As ReportStartEventHandler
    Public Shadows Delegate Sub ReportFetchInitEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportFetchInit As ReportFetchInitEventHandler
    Public Shadows Delegate Sub ReportFetchNextEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportFetchNext As ReportFetchNextEventHandler
    Public Shadows Delegate Sub ReportFinishEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportFinish As ReportFinishEventHandler
    Public Shadows Delegate Sub ReportNotifyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportNotify As ReportNotifyEventHandler
    Public Shadows Delegate Sub RowHeaderClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' A handler attached to RowHeaderClick is not called on RowHeaderDoubleClick. The two are
    ''' independent lists, and a double click reaches only whichever of them the dispatcher raises.
    ''' </summary>
    Public Shadows Event RowHeaderClick As RowHeaderClickEventHandler
    Public Shadows Delegate Sub RowHeaderDoubleClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RowHeaderDoubleClick As RowHeaderDoubleClickEventHandler
    Public Shadows Delegate Sub RowValidateEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RowValidate As RowValidateEventHandler
    Public Shadows Delegate Sub RowSetContextEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RowSetContext As RowSetContextEventHandler
    Public Shadows Delegate Sub ScrollBarEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ScrollBar As ScrollBarEventHandler
    Public Shadows Delegate Sub SetFocusEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event SetFocus As SetFocusEventHandler
    Public Shadows Delegate Sub SqlErrorEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event SqlError As SqlErrorEventHandler
    Public Shadows Delegate Sub TimerEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Timer As TimerEventHandler
    Public Shadows Delegate Sub ValidateEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' Validate on SalListView behaves as on the other classes: with no subscribers a raise does
    ''' nothing, so the raiser gets no result from a handler that was never attached.
    ''' </summary>
    Public Shadows Event Validate As ValidateEventHandler
    Public Shadows Delegate Sub CustControlCmdEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CustControlCmd As CustControlCmdEventHandler
    Public Shadows Delegate Sub DragCanAutoStartEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragCanAutoStart As DragCanAutoStartEventHandler
    Public Shadows Delegate Sub DragStartEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragStart As DragStartEventHandler
    Public Shadows Delegate Sub DragEndEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragEnd As DragEndEventHandler
    Public Shadows Delegate Sub DragNotifyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragNotify As DragNotifyEventHandler
    Public Shadows Delegate Sub DragExitEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragExit As DragExitEventHandler
    Public Shadows Delegate Sub DragMoveEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragMove As DragMoveEventHandler
    Public Shadows Delegate Sub TabChangeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event TabChange As TabChangeEventHandler
    Public Shadows Delegate Sub RTFFileModifiedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RTFFileModified As RTFFileModifiedEventHandler
    Public Shadows Delegate Sub RTFFileExistsEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RTFFileExists As RTFFileExistsEventHandler
    Public Shadows Delegate Sub NavResizeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavResize As NavResizeEventHandler
    Public Shadows Delegate Sub ItemExpandedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' ItemExpanded and ItemCollapsed are separate lists. Attaching one handler to both makes it
    ''' run on each, and it can tell the two apart only by the argument object or by keeping two
    ''' handlers.
    ''' </summary>
    Public Shadows Event ItemExpanded As ItemExpandedEventHandler
    Public Shadows Delegate Sub ItemCollapsedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ItemCollapsed As ItemCollapsedEventHandler
    Public Shadows Delegate Sub NavGroupExpandedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavGroupExpanded As NavGroupExpandedEventHandler
    Public Shadows Delegate Sub NavGroupCollapsedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavGroupCollapsed As NavGroupCollapsedEventHandler
    Public Shadows Delegate Sub NavChangeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavChange As NavChangeEventHandler
    Public Shadows Delegate Sub XMLRowDoneEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event XMLRowDone As XMLRowDoneEventHandler
    Public Shadows Delegate Sub WPFEventEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event WPFEvent As WPFEventEventHandler
    Public Shadows Delegate Sub NetExceptionEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NetException As NetExceptionEventHandler
    Public Shadows Delegate Sub UserEventEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' UserEvent on a SalListView is a different member from UserEvent on any other class here.
    ''' Attaching a handler to it through a reference typed as a base type binds to the base type's
    ''' declaration, if there is one, and not to this one.
    ''' </summary>
    Public Shadows Event UserEvent As UserEventEventHandler
End Class

Partial Public Class SalHScrollBar
    ''' <summary>
    ''' SalHScrollBar has its own copy of the declarations, with separate delegate types. A method
    ''' meant to serve both scroll bar classes is written once, but it is attached once per class
    ''' through references of each class's own type.
    ''' </summary>
    Public Shadows Delegate Sub ActivateFormEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ActivateForm As ActivateFormEventHandler
    Public Shadows Delegate Sub AnyEditEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event AnyEdit As AnyEditEventHandler
    Public Shadows Delegate Sub AppExitEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event AppExit As AppExitEventHandler
    Public Shadows Delegate Sub AppStartupEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event AppStartup As AppStartupEventHandler
    Public Shadows Delegate Sub CaptionDoubleClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CaptionDoubleClick As CaptionDoubleClickEventHandler
    Public Shadows Delegate Sub ClickedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Clicked As ClickedEventHandler
    Public Shadows Delegate Sub CloseFormEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CloseForm As CloseFormEventHandler
    Public Shadows Delegate Sub CreateEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Create As CreateEventHandler
    Public Shadows Delegate Sub CreateCompleteEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CreateComplete As CreateCompleteEventHandler
    Public Shadows Delegate Sub ColumnSelectClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ColumnSelectClick As ColumnSelectClickEventHandler
    Public Shadows Delegate Sub ContextMenuClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ContextMenuClick As ContextMenuClickEventHandler
    Public Shadows Delegate Sub CornerClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CornerClick As CornerClickEventHandler
    Public Shadows Delegate Sub CornerDoubleClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CornerDoubleClick As CornerDoubleClickEventHandler
    Public Shadows Delegate Sub CountRowsEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CountRows As CountRowsEventHandler
    Public Shadows Delegate Sub DestroyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Destroy As DestroyEventHandler
    Public Shadows Delegate Sub DockEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Dock As DockEventHandler
    Public Shadows Delegate Sub DockChangeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DockChange As DockChangeEventHandler
    Public Shadows Delegate Sub DockResizeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DockResize As DockResizeEventHandler
    Public Shadows Delegate Sub DockResizeNotifyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DockResizeNotify As DockResizeNotifyEventHandler
    Public Shadows Delegate Sub DoubleClickedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DoubleClicked As DoubleClickedEventHandler
    Public Shadows Delegate Sub DragDroppedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragDropped As DragDroppedEventHandler
    Public Shadows Delegate Sub DragEnterEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragEnter As DragEnterEventHandler
    Public Shadows Delegate Sub DroppingDownEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DroppingDown As DroppingDownEventHandler
    Public Shadows Delegate Sub DropFilesEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DropFiles As DropFilesEventHandler
    Public Shadows Delegate Sub EndCellTabEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event EndCellTab As EndCellTabEventHandler
    Public Shadows Delegate Sub FieldEditEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event FieldEdit As FieldEditEventHandler
    Public Shadows Delegate Sub FetchDoneEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event FetchDone As FetchDoneEventHandler
    Public Shadows Delegate Sub FetchRowEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event FetchRow As FetchRowEventHandler
    Public Shadows Delegate Sub FetchRowDoneEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event FetchRowDone As FetchRowDoneEventHandler
    Public Shadows Delegate Sub HelpEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Help As HelpEventHandler
    Public Shadows Delegate Sub KillFocusEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event KillFocus As KillFocusEventHandler
    Public Shadows Delegate Sub PrintEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Print As PrintEventHandler
    Public Shadows Delegate Sub ReportStartEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportStart As ReportStartEventHandler
    Public Shadows Delegate Sub ReportFetchInitEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportFetchInit As ReportFetchInitEventHandler
    Public Shadows Delegate Sub ReportFetchNextEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportFetchNext As ReportFetchNextEventHandler
    Public Shadows Delegate Sub ReportFinishEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportFinish As ReportFinishEventHandler
    Public Shadows Delegate Sub ReportNotifyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportNotify As ReportNotifyEventHandler
    Public Shadows Delegate Sub RowHeaderClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RowHeaderClick As RowHeaderClickEventHandler
    Public Shadows Delegate Sub RowHeaderDoubleClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RowHeaderDoubleClick As RowHeaderDoubleClickEventHandler
    Public Shadows Delegate Sub RowValidateEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RowValidate As RowValidateEventHandler
    Public Shadows Delegate Sub RowSetContextEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RowSetContext As RowSetContextEventHandler
    Public Shadows Delegate Sub ScrollBarEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' ScrollBar is an event of SalHScrollBar, with its own list per instance. Attaching to it on
    ''' one scroll bar does not reach a SalVScrollBar, even one on the same form.
    ''' </summary>
    Public Shadows Event ScrollBar As ScrollBarEventHandler
    Public Shadows Delegate Sub SetFocusEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event SetFocus As SetFocusEventHandler
    Public Shadows Delegate Sub SqlErrorEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event SqlError As SqlErrorEventHandler
    Public Shadows Delegate Sub TimerEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' Handlers attached to Timer run on the thread that performs the raise. Nothing in this
    ''' declaration moves the call onto another thread, so a handler that touches other controls
    ''' depends on that thread.
    ''' </summary>
    Public Shadows Event Timer As TimerEventHandler
    Public Shadows Delegate Sub ValidateEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Validate As ValidateEventHandler
    Public Shadows Delegate Sub CustControlCmdEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CustControlCmd As CustControlCmdEventHandler
    Public Shadows Delegate Sub DragCanAutoStartEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragCanAutoStart As DragCanAutoStartEventHandler
    Public Shadows Delegate Sub DragStartEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragStart As DragStartEventHandler
    Public Shadows Delegate Sub DragEndEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragEnd As DragEndEventHandler
    Public Shadows Delegate Sub DragNotifyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragNotify As DragNotifyEventHandler
    Public Shadows Delegate Sub DragExitEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragExit As DragExitEventHandler
    Public Shadows Delegate Sub DragMoveEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragMove As DragMoveEventHandler
    Public Shadows Delegate Sub TabChangeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event TabChange As TabChangeEventHandler
    Public Shadows Delegate Sub RTFFileModifiedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RTFFileModified As RTFFileModifiedEventHandler
    Public Shadows Delegate Sub RTFFileExistsEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RTFFileExists As RTFFileExistsEventHandler
    Public Shadows Delegate Sub NavResizeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavResize As NavResizeEventHandler
    Public Shadows Delegate Sub ItemExpandedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ItemExpanded As ItemExpandedEventHandler
    Public Shadows Delegate Sub ItemCollapsedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ItemCollapsed As ItemCollapsedEventHandler
    Public Shadows Delegate Sub NavGroupExpandedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavGroupExpanded As NavGroupExpandedEventHandler
    Public Shadows Delegate Sub NavGroupCollapsedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavGroupCollapsed As NavGroupCollapsedEventHandler
    Public Shadows Delegate Sub NavChangeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavChange As NavChangeEventHandler
    Public Shadows Delegate Sub XMLRowDoneEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event XMLRowDone As XMLRowDoneEventHandler
    Public Shadows Delegate Sub WPFEventEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event WPFEvent As WPFEventEventHandler
    Public Shadows Delegate Sub NetExceptionEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NetException As NetExceptionEventHandler
    Public Shadows Delegate Sub UserEventEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' A Custom Event rewrite of UserEvent in SalHScrollBar alone would keep callers binding, as
    ''' long as the delegate type stays the same. It would make this class differ from
    ''' SalVScrollBar, though, and code built on the pairs being alike would have to take that into
    ''' account.
    ''' </summary>
    Public Shadows Event UserEvent As UserEventEventHandler
End Class

Partial Public Class SalVScrollBar
    ''' <summary>
    ''' SalVScrollBar repeats the same pairs. Its ActivateFormEventHandler is unrelated to
    ''' SalHScrollBar.ActivateFormEventHandler, so a delegate stored for one cannot be attached to
    ''' the other without wrapping.
    ''' </summary>
    Public Shadows Delegate Sub ActivateFormEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ActivateForm As ActivateFormEventHandler
    Public Shadows Delegate Sub AnyEditEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event AnyEdit As AnyEditEventHandler
    Public Shadows Delegate Sub AppExitEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event AppExit As AppExitEventHandler
    Public Shadows Delegate Sub AppStartupEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event AppStartup As AppStartupEventHandler
    Public Shadows Delegate Sub CaptionDoubleClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CaptionDoubleClick As CaptionDoubleClickEventHandler
    Public Shadows Delegate Sub ClickedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' When the same handler is attached to Clicked on a horizontal and a vertical bar, two
    ''' delegates exist, one per class type. Detaching from one leaves the other attached.
    ''' </summary>
    Public Shadows Event Clicked As ClickedEventHandler
    Public Shadows Delegate Sub CloseFormEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CloseForm As CloseFormEventHandler
    Public Shadows Delegate Sub CreateEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Create As CreateEventHandler
    Public Shadows Delegate Sub CreateCompleteEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CreateComplete As CreateCompleteEventHandler
    Public Shadows Delegate Sub ColumnSelectClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ColumnSelectClick As ColumnSelectClickEventHandler
    Public Shadows Delegate Sub ContextMenuClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ContextMenuClick As ContextMenuClickEventHandler
    Public Shadows Delegate Sub CornerClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CornerClick As CornerClickEventHandler
    Public Shadows Delegate Sub CornerDoubleClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CornerDoubleClick As CornerDoubleClickEventHandler
    Public Shadows Delegate Sub CountRowsEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CountRows As CountRowsEventHandler
    Public Shadows Delegate Sub DestroyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Destroy As DestroyEventHandler
    Public Shadows Delegate Sub DockEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Dock As DockEventHandler
    Public Shadows Delegate Sub DockChangeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DockChange As DockChangeEventHandler
    Public Shadows Delegate Sub DockResizeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DockResize As DockResizeEventHandler
    Public Shadows Delegate Sub DockResizeNotifyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DockResizeNotify As DockResizeNotifyEventHandler
    Public Shadows Delegate Sub DoubleClickedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DoubleClicked As DoubleClickedEventHandler
    Public Shadows Delegate Sub DragDroppedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragDropped As DragDroppedEventHandler
    Public Shadows Delegate Sub DragEnterEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragEnter As DragEnterEventHandler
    Public Shadows Delegate Sub DroppingDownEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DroppingDown As DroppingDownEventHandler
    Public Shadows Delegate Sub DropFilesEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DropFiles As DropFilesEventHandler
    Public Shadows Delegate Sub EndCellTabEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event EndCellTab As EndCellTabEventHandler
    Public Shadows Delegate Sub FieldEditEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event FieldEdit As FieldEditEventHandler
    Public Shadows Delegate Sub FetchDoneEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event FetchDone As FetchDoneEventHandler
    Public Shadows Delegate Sub FetchRowEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event FetchRow As FetchRowEventHandler
    Public Shadows Delegate Sub FetchRowDoneEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event FetchRowDone As FetchRowDoneEventHandler
    Public Shadows Delegate Sub HelpEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Help As HelpEventHandler
    Public Shadows Delegate Sub KillFocusEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event KillFocus As KillFocusEventHandler
    Public Shadows Delegate Sub PrintEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Print As PrintEventHandler
    Public Shadows Delegate Sub ReportStartEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportStart As ReportStartEventHandler
    Public Shadows Delegate Sub ReportFetchInitEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportFetchInit As ReportFetchInitEventHandler
    Public Shadows Delegate Sub ReportFetchNextEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportFetchNext As ReportFetchNextEventHandler
    Public Shadows Delegate Sub ReportFinishEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportFinish As ReportFinishEventHandler
    Public Shadows Delegate Sub ReportNotifyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportNotify As ReportNotifyEventHandler
    Public Shadows Delegate Sub RowHeaderClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RowHeaderClick As RowHeaderClickEventHandler
    Public Shadows Delegate Sub RowHeaderDoubleClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RowHeaderDoubleClick As RowHeaderDoubleClickEventHandler
    Public Shadows Delegate Sub RowValidateEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RowValidate As RowValidateEventHandler
    Public Shadows Delegate Sub RowSetContextEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RowSetContext As RowSetContextEventHandler
    Public Shadows Delegate Sub ScrollBarEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' ScrollBar here and ScrollBar in SalHScrollBar share a name and a signature but no storage.
    ''' Reflection code that looks the event up by name must do so on each concrete type.
    ''' </summary>
    Public Shadows Event ScrollBar As ScrollBarEventHandler
    Public Shadows Delegate Sub SetFocusEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event SetFocus As SetFocusEventHandler
    Public Shadows Delegate Sub SqlErrorEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event SqlError As SqlErrorEventHandler
    Public Shadows Delegate Sub TimerEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Timer As TimerEventHandler
    Public Shadows Delegate Sub ValidateEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' The Validate delegate is a Sub here as well, so no handler result comes back through the
    ''' call. The argument object is the only path from the handler to the raiser.
    ''' </summary>
    Public Shadows Event Validate As ValidateEventHandler
    Public Shadows Delegate Sub CustControlCmdEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CustControlCmd As CustControlCmdEventHandler
    Public Shadows Delegate Sub DragCanAutoStartEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragCanAutoStart As DragCanAutoStartEventHandler
    Public Shadows Delegate Sub DragStartEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragStart As DragStartEventHandler
    Public Shadows Delegate Sub DragEndEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragEnd As DragEndEventHandler
    Public Shadows Delegate Sub DragNotifyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragNotify As DragNotifyEventHandler
    Public Shadows Delegate Sub DragExitEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragExit As DragExitEventHandler
    Public Shadows Delegate Sub DragMoveEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragMove As DragMoveEventHandler
    Public Shadows Delegate Sub TabChangeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event TabChange As TabChangeEventHandler
    Public Shadows Delegate Sub RTFFileModifiedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RTFFileModified As RTFFileModifiedEventHandler
    Public Shadows Delegate Sub RTFFileExistsEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RTFFileExists As RTFFileExistsEventHandler
    Public Shadows Delegate Sub NavResizeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavResize As NavResizeEventHandler
    Public Shadows Delegate Sub ItemExpandedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ItemExpanded As ItemExpandedEventHandler
    Public Shadows Delegate Sub ItemCollapsedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ItemCollapsed As ItemCollapsedEventHandler
    Public Shadows Delegate Sub NavGroupExpandedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavGroupExpanded As NavGroupExpandedEventHandler
    Public Shadows Delegate Sub NavGroupCollapsedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavGroupCollapsed As NavGroupCollapsedEventHandler
    Public Shadows Delegate Sub NavChangeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavChange As NavChangeEventHandler
    Public Shadows Delegate Sub XMLRowDoneEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event XMLRowDone As XMLRowDoneEventHandler
    Public Shadows Delegate Sub WPFEventEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event WPFEvent As WPFEventEventHandler
    Public Shadows Delegate Sub NetExceptionEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NetException As NetExceptionEventHandler
    Public Shadows Delegate Sub UserEventEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' A SalVScrollBar object holds a strong reference to every target in its UserEvent list. Forms
    ''' that attach to it should detach before they are discarded if the bar outlives them.
    ''' </summary>
    Public Shadows Event UserEvent As UserEventEventHandler
End Class

Partial Public Class SalMonthCalendar
    ''' <summary>
    ''' SalMonthCalendar repeats the same pairs with its own delegate types. Each event starts with
    ''' an empty list on each new calendar object, so nothing carries over from another instance.
    ''' </summary>
    Public Shadows Delegate Sub ActivateFormEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ActivateForm As ActivateFormEventHandler
    Public Shadows Delegate Sub AnyEditEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event AnyEdit As AnyEditEventHandler
    Public Shadows Delegate Sub AppExitEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event AppExit As AppExitEventHandler
    Public Shadows Delegate Sub AppStartupEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event AppStartup As AppStartupEventHandler
    Public Shadows Delegate Sub CaptionDoubleClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CaptionDoubleClick As CaptionDoubleClickEventHandler
    Public Shadows Delegate Sub ClickedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' Clicked and DoubleClicked on a SalMonthCalendar are separate lists. A handler attached to
    ''' both runs once for each event that is actually raised.
    ''' </summary>
    Public Shadows Event Clicked As ClickedEventHandler
    Public Shadows Delegate Sub CloseFormEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CloseForm As CloseFormEventHandler
    Public Shadows Delegate Sub CreateEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Create As CreateEventHandler
    Public Shadows Delegate Sub CreateCompleteEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CreateComplete As CreateCompleteEventHandler
    Public Shadows Delegate Sub ColumnSelectClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ColumnSelectClick As ColumnSelectClickEventHandler
    Public Shadows Delegate Sub ContextMenuClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ContextMenuClick As ContextMenuClickEventHandler
    Public Shadows Delegate Sub CornerClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CornerClick As CornerClickEventHandler
    Public Shadows Delegate Sub CornerDoubleClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CornerDoubleClick As CornerDoubleClickEventHandler
    Public Shadows Delegate Sub CountRowsEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CountRows As CountRowsEventHandler
    Public Shadows Delegate Sub DestroyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Destroy As DestroyEventHandler
    Public Shadows Delegate Sub DockEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Dock As DockEventHandler
    Public Shadows Delegate Sub DockChangeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DockChange As DockChangeEventHandler
    Public Shadows Delegate Sub DockResizeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DockResize As DockResizeEventHandler
    Public Shadows Delegate Sub DockResizeNotifyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DockResizeNotify As DockResizeNotifyEventHandler
    Public Shadows Delegate Sub DoubleClickedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DoubleClicked As DoubleClickedEventHandler
    Public Shadows Delegate Sub DragDroppedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragDropped As DragDroppedEventHandler
    Public Shadows Delegate Sub DragEnterEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragEnter As DragEnterEventHandler
    Public Shadows Delegate Sub DroppingDownEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DroppingDown As DroppingDownEventHandler
    Public Shadows Delegate Sub DropFilesEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DropFiles As DropFilesEventHandler
    Public Shadows Delegate Sub EndCellTabEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event EndCellTab As EndCellTabEventHandler
    Public Shadows Delegate Sub FieldEditEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event FieldEdit As FieldEditEventHandler
    Public Shadows Delegate Sub FetchDoneEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event FetchDone As FetchDoneEventHandler
    Public Shadows Delegate Sub FetchRowEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event FetchRow As FetchRowEventHandler
    Public Shadows Delegate Sub FetchRowDoneEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event FetchRowDone As FetchRowDoneEventHandler
    Public Shadows Delegate Sub HelpEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Help As HelpEventHandler
    Public Shadows Delegate Sub KillFocusEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event KillFocus As KillFocusEventHandler
    Public Shadows Delegate Sub PrintEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Print As PrintEventHandler
    Public Shadows Delegate Sub ReportStartEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportStart As ReportStartEventHandler
    Public Shadows Delegate Sub ReportFetchInitEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportFetchInit As ReportFetchInitEventHandler
    Public Shadows Delegate Sub ReportFetchNextEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportFetchNext As ReportFetchNextEventHandler
    Public Shadows Delegate Sub ReportFinishEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportFinish As ReportFinishEventHandler
    Public Shadows Delegate Sub ReportNotifyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportNotify As ReportNotifyEventHandler
    Public Shadows Delegate Sub RowHeaderClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RowHeaderClick As RowHeaderClickEventHandler
    Public Shadows Delegate Sub RowHeaderDoubleClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RowHeaderDoubleClick As RowHeaderDoubleClickEventHandler
    Public Shadows Delegate Sub RowValidateEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' RowValidate and Validate are independent here. A handler that sets a failure on the
    ''' WindowsMsgArgs object of one raise has no effect on a raise of the other, which gets its own
    ''' argument.
    ''' </summary>
    Public Shadows Event RowValidate As RowValidateEventHandler
    Public Shadows Delegate Sub RowSetContextEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RowSetContext As RowSetContextEventHandler
    Public Shadows Delegate Sub ScrollBarEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ScrollBar As ScrollBarEventHandler
    Public Shadows Delegate Sub SetFocusEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event SetFocus As SetFocusEventHandler
    Public Shadows Delegate Sub SqlErrorEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event SqlError As SqlErrorEventHandler
    Public Shadows Delegate Sub TimerEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Timer As TimerEventHandler
    Public Shadows Delegate Sub ValidateEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Validate As ValidateEventHandler
    Public Shadows Delegate Sub CustControlCmdEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CustControlCmd As CustControlCmdEventHandler
    Public Shadows Delegate Sub DragCanAutoStartEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragCanAutoStart As DragCanAutoStartEventHandler
    Public Shadows Delegate Sub DragStartEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragStart As DragStartEventHandler
    Public Shadows Delegate Sub DragEndEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragEnd As DragEndEventHandler
    Public Shadows Delegate Sub DragNotifyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragNotify As DragNotifyEventHandler
    Public Shadows Delegate Sub DragExitEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragExit As DragExitEventHandler
    Public Shadows Delegate Sub DragMoveEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragMove As DragMoveEventHandler
    Public Shadows Delegate Sub TabChangeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' A handler attached to TabChange through a base-typed variable that holds a SalMonthCalendar
    ''' sits on the base event's list. This declaration's list stays empty in that case.
    ''' </summary>
    Public Shadows Event TabChange As TabChangeEventHandler
    Public Shadows Delegate Sub RTFFileModifiedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RTFFileModified As RTFFileModifiedEventHandler
    Public Shadows Delegate Sub RTFFileExistsEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RTFFileExists As RTFFileExistsEventHandler
    Public Shadows Delegate Sub NavResizeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavResize As NavResizeEventHandler
    Public Shadows Delegate Sub ItemExpandedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ItemExpanded As ItemExpandedEventHandler
    Public Shadows Delegate Sub ItemCollapsedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ItemCollapsed As ItemCollapsedEventHandler
    Public Shadows Delegate Sub NavGroupExpandedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavGroupExpanded As NavGroupExpandedEventHandler
    Public Shadows Delegate Sub NavGroupCollapsedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavGroupCollapsed As NavGroupCollapsedEventHandler
    Public Shadows Delegate Sub NavChangeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavChange As NavChangeEventHandler
    Public Shadows Delegate Sub XMLRowDoneEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event XMLRowDone As XMLRowDoneEventHandler
    Public Shadows Delegate Sub WPFEventEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event WPFEvent As WPFEventEventHandler
    Public Shadows Delegate Sub NetExceptionEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NetException As NetExceptionEventHandler
    Public Shadows Delegate Sub UserEventEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' For UserEvent on SalMonthCalendar, a handler that throws stops the handlers after it for
    ''' that raise and passes the exception to the raiser, as on the other classes.
    ''' </summary>
    Public Shadows Event UserEvent As UserEventEventHandler
End Class

Partial Public Class SalDateTimePicker
    ''' <summary>
    ''' SalDateTimePicker, like each class above, declares the full set with its own delegate types.
    ''' A handler written for SalMonthCalendar's ActivateForm can be attached here with AddressOf,
    ''' but the delegate object is not shared.
    ''' </summary>
    Public Shadows Delegate Sub ActivateFormEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ActivateForm As ActivateFormEventHandler
    Public Shadows Delegate Sub AnyEditEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event AnyEdit As AnyEditEventHandler
    Public Shadows Delegate Sub AppExitEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event AppExit As AppExitEventHandler
    Public Shadows Delegate Sub AppStartupEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event AppStartup As AppStartupEventHandler
    Public Shadows Delegate Sub CaptionDoubleClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CaptionDoubleClick As CaptionDoubleClickEventHandler
    Public Shadows Delegate Sub ClickedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' Clicked on SalDateTimePicker keeps handlers in the order they were added, so the one
    ''' attached first runs first and can prepare state in the argument object for those that
    ''' follow.
    ''' </summary>
    Public Shadows Event Clicked As ClickedEventHandler
    Public Shadows Delegate Sub CloseFormEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CloseForm As CloseFormEventHandler
    Public Shadows Delegate Sub CreateEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Create As CreateEventHandler
    Public Shadows Delegate Sub CreateCompleteEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CreateComplete As CreateCompleteEventHandler
    Public Shadows Delegate Sub ColumnSelectClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ColumnSelectClick As ColumnSelectClickEventHandler
    Public Shadows Delegate Sub ContextMenuClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ContextMenuClick As ContextMenuClickEventHandler
    Public Shadows Delegate Sub CornerClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CornerClick As CornerClickEventHandler
    Public Shadows Delegate Sub CornerDoubleClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CornerDoubleClick As CornerDoubleClickEventHandler
    Public Shadows Delegate Sub CountRowsEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CountRows As CountRowsEventHandler
    Public Shadows Delegate Sub DestroyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Destroy As DestroyEventHandler
    Public Shadows Delegate Sub DockEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Dock As DockEventHandler
    Public Shadows Delegate Sub DockChangeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DockChange As DockChangeEventHandler
    Public Shadows Delegate Sub DockResizeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DockResize As DockResizeEventHandler
    Public Shadows Delegate Sub DockResizeNotifyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DockResizeNotify As DockResizeNotifyEventHandler
    Public Shadows Delegate Sub DoubleClickedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DoubleClicked As DoubleClickedEventHandler
    Public Shadows Delegate Sub DragDroppedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragDropped As DragDroppedEventHandler
    Public Shadows Delegate Sub DragEnterEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragEnter As DragEnterEventHandler
    Public Shadows Delegate Sub DroppingDownEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' DroppingDown is declared here as a separate event with its own list on each picker instance.
    ''' Attaching to it on one SalDateTimePicker does not reach another picker, even one on the same
    ''' form.
    ''' </summary>
    Public Shadows Event DroppingDown As DroppingDownEventHandler
    Public Shadows Delegate Sub DropFilesEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DropFiles As DropFilesEventHandler
    Public Shadows Delegate Sub EndCellTabEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event EndCellTab As EndCellTabEventHandler
    Public Shadows Delegate Sub FieldEditEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event FieldEdit As FieldEditEventHandler
    Public Shadows Delegate Sub FetchDoneEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event FetchDone As FetchDoneEventHandler
    Public Shadows Delegate Sub FetchRowEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event FetchRow As FetchRowEventHandler
    Public Shadows Delegate Sub FetchRowDoneEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event FetchRowDone As FetchRowDoneEventHandler
    Public Shadows Delegate Sub HelpEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Help As HelpEventHandler
    Public Shadows Delegate Sub KillFocusEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event KillFocus As KillFocusEventHandler
    Public Shadows Delegate Sub PrintEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Print As PrintEventHandler
    Public Shadows Delegate Sub ReportStartEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportStart As ReportStartEventHandler
    Public Shadows Delegate Sub ReportFetchInitEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportFetchInit As ReportFetchInitEventHandler
    Public Shadows Delegate Sub ReportFetchNextEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportFetchNext As ReportFetchNextEventHandler
    Public Shadows Delegate Sub ReportFinishEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportFinish As ReportFinishEventHandler
    Public Shadows Delegate Sub ReportNotifyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ReportNotify As ReportNotifyEventHandler
    Public Shadows Delegate Sub RowHeaderClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RowHeaderClick As RowHeaderClickEventHandler
    Public Shadows Delegate Sub RowHeaderDoubleClickEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RowHeaderDoubleClick As RowHeaderDoubleClickEventHandler
    Public Shadows Delegate Sub RowValidateEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RowValidate As RowValidateEventHandler
    Public Shadows Delegate Sub RowSetContextEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RowSetContext As RowSetContextEventHandler
    Public Shadows Delegate Sub ScrollBarEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ScrollBar As ScrollBarEventHandler
    Public Shadows Delegate Sub SetFocusEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event SetFocus As SetFocusEventHandler
    Public Shadows Delegate Sub SqlErrorEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event SqlError As SqlErrorEventHandler
    Public Shadows Delegate Sub TimerEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event Timer As TimerEventHandler
    Public Shadows Delegate Sub ValidateEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' If a Validate handler on the picker sets a result on the argument object, a later handler
    ''' can overwrite it, because every handler receives the same object in turn.
    ''' </summary>
    Public Shadows Event Validate As ValidateEventHandler
    Public Shadows Delegate Sub CustControlCmdEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event CustControlCmd As CustControlCmdEventHandler
    Public Shadows Delegate Sub DragCanAutoStartEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragCanAutoStart As DragCanAutoStartEventHandler
    Public Shadows Delegate Sub DragStartEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragStart As DragStartEventHandler
    Public Shadows Delegate Sub DragEndEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragEnd As DragEndEventHandler
    Public Shadows Delegate Sub DragNotifyEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragNotify As DragNotifyEventHandler
    Public Shadows Delegate Sub DragExitEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragExit As DragExitEventHandler
    Public Shadows Delegate Sub DragMoveEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event DragMove As DragMoveEventHandler
    Public Shadows Delegate Sub TabChangeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event TabChange As TabChangeEventHandler
    Public Shadows Delegate Sub RTFFileModifiedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RTFFileModified As RTFFileModifiedEventHandler
    Public Shadows Delegate Sub RTFFileExistsEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event RTFFileExists As RTFFileExistsEventHandler
    Public Shadows Delegate Sub NavResizeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavResize As NavResizeEventHandler
    Public Shadows Delegate Sub ItemExpandedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ItemExpanded As ItemExpandedEventHandler
    Public Shadows Delegate Sub ItemCollapsedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event ItemCollapsed As ItemCollapsedEventHandler
    Public Shadows Delegate Sub NavGroupExpandedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavGroupExpanded As NavGroupExpandedEventHandler
    Public Shadows Delegate Sub NavGroupCollapsedEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavGroupCollapsed As NavGroupCollapsedEventHandler
    Public Shadows Delegate Sub NavChangeEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NavChange As NavChangeEventHandler
    Public Shadows Delegate Sub XMLRowDoneEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event XMLRowDone As XMLRowDoneEventHandler
    Public Shadows Delegate Sub WPFEventEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event WPFEvent As WPFEventEventHandler
    Public Shadows Delegate Sub NetExceptionEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    Public Shadows Event NetException As NetExceptionEventHandler
    Public Shadows Delegate Sub UserEventEventHandler(ByVal WindowsMsgArgs As WindowsMsgEventArgs)
    ''' <summary>
    ''' UserEvent closes the list in the same position as in every class in this file. Keep new
    ''' pairs in the same place in each class so the declarations stay easy to compare line for
    ''' line.
    ''' </summary>
    Public Shadows Event UserEvent As UserEventEventHandler
End Class

End Namespace
