' Makes a tab page act as a SAL parent window that can send messages to the controls it contains.
' The first time it sends to its own children, which create and destroy messages trigger, it walks
' its control tree once. It caches the descendants that accept messages in a list, and later sends
' reuse that list. Sending carries on past handlers that throw or that add to the list while a
' send is under way. The owning form comes either from an alternate root set by a subclass or from
' the enclosing SalTabControl, and embedding a child form and sending to the whole form are both
' handed to that form as a SalManagedForm. Child lookups walk the page's Children in order and
' pick windows whose control type shares a bit with the caller's mask.
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports System.Windows
Imports System.Windows.Controls

Namespace Windows
    ''' <summary>
    ''' The tab page is both a message receiver (IMessageable) and a parent window
    ''' (ISalParentWindow), so it can sit in a form's message list and also own and enumerate child
    ''' windows.
    ''' </summary>
    Public Class SalTabPage
        Inherits Elmerio.TD.Runtime.Wpf.Emulation.TabPage
        Implements ISalParentWindow, Elmerio.TD.Runtime.SalSystem.IVarLookupControl, IMessageable

#Region " Data "
        ''' <summary>
        ''' Stays Nothing until PopulateMessageableControlList first runs. Once it is non-null,
        ''' SendMsgToChildrenOfContainer reuses it as is, and nothing in this class clears or
        ''' rebuilds it, so controls added to the page later are not picked up by that path.
        ''' </summary>
        Protected m_MessageableControls As List(Of IMessageable)
        Private m_childWindow As String
        Friend m_childWindowLoaded As Boolean
#End Region


        ''' <summary>
        ''' Returns the direct parent control when it is an IVarLookupParent. Otherwise the search
        ''' starts at the grandparent, skipping the direct parent, and climbs until an
        ''' IVarLookupParent is found. With no parent at all, the result is Nothing.
        ''' </summary>
        Public Function GetParent() As IVarLookupParent Implements IVarLookupControl.GetParent
            Try
                If TypeOf Me.ParentControl Is Elmerio.TD.Runtime.SalSystem.IVarLookupParent Then
                    Return CType(Me.ParentControl, IVarLookupParent)
                ElseIf Not Me.ParentControl Is Nothing Then
                    'just go up a level, probably an anonymous panel
                    Dim ctl As IControl = Me.ParentControl.ParentControl
                    ' The walk ends at the first ancestor that implements IVarLookupParent;
                    ' running past the top of the chain (a Nothing parent) ends the loop and falls
                    ' through to the Nothing result.
                    While Not ctl Is Nothing
                        If TypeOf ctl Is IVarLookupParent Then
                            Return CType(ctl, IVarLookupParent)
                        End If
                        ctl = ctl.ParentControl
                    End While
                End If
            Catch ex As Exception
                ' Exceptions during the walk are only traced, and the caller then gets Nothing,
                ' just as if no lookup parent existed.
                SalTrace.WriteLine("SalDriveListBox", "GetParent", ex.Message, System.Diagnostics.TraceLevel.Error)
            End Try
            ' Reached when there is no parent, when no ancestor qualifies, or after a traced
            ' exception.
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns False only when bStaticsAsWindows is False and the control is a SalLabel,
        ''' SalLine or SalFrame; every other case gives True. For example, a SalLabel with
        ''' bStaticsAsWindows set to True returns True and is collected like any other message
        ''' receiver.
        ''' </summary>
        Private Function IsNotAnInvalidLightweight(ByVal ctl As IControl) As Boolean
            Dim bIsNotAElement As Boolean = True

            If SalManagedForm.bStaticsAsWindows = False Then
                If TypeOf ctl Is SalLabel OrElse TypeOf ctl Is SalLine OrElse _
                TypeOf ctl Is SalFrame Then
                    'These line up with the Blocks that Flow Panels use to handle windowless controls and so they are not considered "IMessageable"
                    bIsNotAElement = False
                End If
            End If

            Return bIsNotAElement
        End Function

        ''' <summary>
        ''' Recursively adds controls that implement IMessageable to the list of IMessageable controls. 
        ''' Note that containers (like SalPanel, SalGroupBox, etc.) that implement IMessageable are also added to the list.
        ''' </summary>
        ''' <param name="ctlContainer"></param>
        ''' <remarks></remarks>
        Protected Sub PopulateMessageableControlList(ByVal ctlContainer As Elmerio.TD.Runtime.Wpf.Emulation.IControl)
            ' Makes three passes over the container's direct children. The first pass runs in
            ' ascending index order and skips Form, PictureBox and SalToolbar. The second pass
            ' runs in descending order and handles only PictureBox, and the third runs in
            ' descending order and handles only SalToolbar. Forms are never entered or added here.
            ' For children [Panel holding Edit, PictureBox, Button], all accepting messages, the
            ' list becomes Edit, Panel, Button, PictureBox.
            Try
                Dim ctl As Elmerio.TD.Runtime.Wpf.Emulation.IControl
                Dim ctlCount As Integer
                Dim idx As Integer

                ' The list is only ever appended to, so running this twice over the same container
                ' adds the same controls a second time; nothing here clears the list or removes
                ' duplicates.
                If m_MessageableControls Is Nothing Then
                    m_MessageableControls = New List(Of IMessageable)
                End If

                'Process the control list from the bottom-up, otherwise the Z-ordering will be goofed-up
                ' and the controls will be on top of wrong ones after a paint, resize etc
                For idx = 0 To ctlContainer.Controls.Count - 1
                    ctl = ctlContainer.Controls(idx)

                    'Forms can only become embedded forms(SalForm -> SalPanel) via AddChildForms() and this operation always 
                    'causes PopulateMessagableControlList() to be called recursively for these sub-forms to get added to the
                    'parent form's Messagable collection.  Therefore we want to explicitly not add Forms here to our m_MessageableControls
                    'for TD.  Absolutely can MDI Forms be added to this list..ability to handle MsgLine is stipulated in specifications.
                    If TypeOf ctl Is Elmerio.TD.Runtime.Wpf.Emulation.Form = False And TypeOf ctl Is Elmerio.TD.Runtime.Wpf.Emulation.PictureBox = False And TypeOf ctl Is SalToolbar = False Then
                        ' Recursively call sub.
                        If ctl.Controls.Count > 0 Then
                            ' Recursing before the Add below puts every descendant ahead of its
                            ' own container in the list, so when the list is sent in order, the
                            ' children get a message before their container does.
                            PopulateMessageableControlList(ctl)
                        End If
                        If TypeOf ctl Is IMessageable AndAlso IsNotAnInvalidLightweight(ctl) = True Then
                            ' Containers that accept messages are added after their contents, as
                            ' the summary above notes; labels, lines and frames are left out when
                            ' IsNotAnInvalidLightweight says so.
                            m_MessageableControls.Add(CType(ctl, IMessageable))
                        End If
                    End If
                Next
                ' Picture boxes are handled apart from the first pass and in reverse index order,
                ' so they land after all the controls the first pass collected at this level, and
                ' are added after their own descendants.
                For idx = ctlContainer.Controls.Count - 1 To 0 Step -1
                    ctl = ctlContainer.Controls(idx)
                    'The previous For...Next loop filtered out PictureBox, so now we want to explicitly add PictureBox items that
                    'implement IMessagable to this QF collection
                    If TypeOf ctl Is Elmerio.TD.Runtime.Wpf.Emulation.PictureBox Then
                        ' Recursively call sub.
                        If ctl.Controls.Count > 0 Then
                            PopulateMessageableControlList(ctl)
                        End If
                        If TypeOf ctl Is IMessageable AndAlso IsNotAnInvalidLightweight(ctl) = True Then
                            m_MessageableControls.Add(CType(ctl, IMessageable))
                        End If
                    End If
                Next
                ' Toolbars are entered only so that their children are collected; the toolbar
                ' itself is never added, because the first pass excludes SalToolbar and this pass
                ' has no Add.
                For idx = ctlContainer.Controls.Count - 1 To 0 Step -1
                    ctl = ctlContainer.Controls(idx)
                    'Just like the previous loop, except this handles the children of SalToolbars
                    If TypeOf ctl Is SalToolbar Then
                        ' Recursively call sub.
                        If ctl.Controls.Count > 0 Then
                            PopulateMessageableControlList(ctl)
                        End If
                    End If
                Next
            Catch ex As Exception
                ' An exception stops the remaining passes for this container only, and entries
                ' already added stay in the list. A recursive call catches its own exceptions, so
                ' a failure inside a sub-container does not end the caller's loop.
                SalTrace.WriteLine("SalManagedForm", "PopulateMessageableControlList", "Exception occurred: " & ex.Message, System.Diagnostics.TraceLevel.Error)
            End Try
        End Sub

        ''' <summary>
        ''' Sends one message to every cached child in list order and builds the cache from this
        ''' page first if needed. A handler that throws is traced and skipped. If a handler changes
        ''' the list during the For Each, the enumerator throws InvalidOperationException, and
        ''' sending resumes just after the last control reached. The result is True even when sends
        ''' failed.
        ''' </summary>
        Public Function SendMsgToChildrenOfContainer(ByVal MessageNum As Long, ByVal wParam As Object, ByVal lParam As Object) As Boolean
            Try
                ' The cache is built from Me only on the first call; every later call reuses the
                ' list exactly as it then stands.
                If m_MessageableControls Is Nothing Then
                    PopulateMessageableControlList(Me)
                End If


                ' Declared outside the inner Try so that the InvalidOperationException handler can
                ' still see which control was reached last.
                Dim ctl As IMessageable = Nothing
                Try
                    For Each ctl In m_MessageableControls
                        ' This per-control Catch takes every exception that SendMsg raises,
                        ' including InvalidOperationException. So the outer handler below only
                        ' ever sees the one the enumerator throws when the list was changed.
                        Try
                            SalWindows.SendMsg(ctl, MessageNum, wParam, lParam)
                        Catch e As Exception
                            SalTrace.WriteLine("SalManagedForm", "SendMsgToChildrenOfContainer", SalWindows.GetSendMsgErrorText(ctl, MessageNum) & "Exception:  " & e.Message, System.Diagnostics.TraceLevel.Error)
                        End Try
                    Next
                Catch e As InvalidOperationException
                    ' This happens if the list is modified during the send msg. In this case we just want to continue from where we left off
                    'find the index of the last element processed
                    Dim startIndex As Integer
                    ' The end index is taken from the list size at the time of the exception, so
                    ' controls appended during the resumed loop below are not reached.
                    Dim lastIndex As Integer = m_MessageableControls.Count - 1

                    ' Example: the list is [A, B, C], and while B is handled a control D is
                    ' appended. The enumerator then throws with ctl = B at index 1, so startIndex
                    ' becomes 2, lastIndex is 3, and C and D receive the message.
                    If Not ctl Is Nothing Then
                        For startIndex = 0 To lastIndex
                            If m_MessageableControls(startIndex) Is ctl Then
                                ' Step past the control already reached, so that it does not get
                                ' the message twice. If ctl is no longer in the list, the loop
                                ' finishes with startIndex at lastIndex + 1 and nothing is resent.
                                startIndex += 1
                                Exit For
                            End If
                        Next
                    Else
                        ' No control was reached before the exception, so sending restarts from
                        ' the first entry.
                        startIndex = 0
                    End If

                    'Continue from where we left off.
                    Dim idx As Integer
                    For idx = startIndex To lastIndex
                        ' Unlike the first loop, this one has no per-control handler. A throwing
                        ' handler here goes to the outer Catch, and the remaining controls get
                        ' nothing.
                        SalWindows.SendMsg(m_MessageableControls(idx), MessageNum, wParam, lParam)
                    Next
                End Try

            Catch ex As Exception
                SalTrace.WriteLine("SalManagedForm", "SendMsgToChildrenOfContainer", "Exception occurred: " & ex.Message, System.Diagnostics.TraceLevel.Error)
            End Try
            ' Callers cannot tell from the result whether any send failed; failures show up only
            ' in the trace.
            Return True
        End Function

#Region " Traces2Do "
        Public Function LateGet(ByVal varName As String) As Object Implements IVarLookupControl.LateGet
            SalTrace.WriteLine("SalToolbar", "LateGet", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
            Return Nothing
        End Function

        Public Function LateGet(ByVal varName As String, ByVal errorOnNotFound As Boolean) As Object Implements IVarLookupControl.LateGet
            SalTrace.WriteLine("SalToolbar", "LateGet", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
            Return Nothing
        End Function

        Public Sub LateSet(ByVal varName As String, ByVal newValue As Object) Implements IVarLookupControl.LateSet
            SalTrace.WriteLine("SalToolbar", "LateSet", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Sub

        Public Sub LateSet(ByVal varName As String, ByVal newValue As Object, ByVal errorOnNotFound As Boolean) Implements IVarLookupControl.LateSet
            SalTrace.WriteLine("SalToolbar", "LateSet", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Sub

        Public Shadows Sub FireClassEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireClassEvent
            SalTrace.WriteLine("SalToolbar", "FireClassEvent", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Sub

        ''' <summary>
        ''' Only create and destroy messages are passed on to the cached child list, each with zero
        ''' wParam and lParam, and the children receive them before the class event runs. Whichever
        ''' of the two comes first builds the list if it is still Nothing.
        ''' </summary>
        Friend Sub FireNativeEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireNativeEvent
            Select Case MsgEventArgs.Message
                Case SalWindows.SAM_Create
                    SendMsgToChildrenOfContainer(SalWindows.SAM_Create, 0, 0)
                Case SalWindows.SAM_Destroy
                    SendMsgToChildrenOfContainer(SalWindows.SAM_Destroy, 0, 0)
            End Select
            ' The child sends above do not receive MsgEventArgs, so Processed reflects only what
            ' the caller handed in.
            If MsgEventArgs.Processed = False Then
                Me.FireClassEvent(MsgEventArgs)
            End If
        End Sub

        Public Sub FireUserEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireUserEvent
            SalTrace.WriteLine("SalToolbar", "FireUserEvent", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Sub

        ReadOnly Property hwnd() As Integer Implements IMessageable.hwnd
            Get
                SalTrace.WriteLine("SalToolbar", "hwnd", "Method not implemented", System.Diagnostics.TraceLevel.Warning)

            End Get
        End Property

        Function BringWindowToTop() As Boolean Implements ISalWindow.BringWindowToTop
            'BringWindowToTop sets focus and moves the window to the top in the z order.
            'We don't really have Z order concepts in winforms, so we will just move the window to the
            'end of the Form.Controls collection, which will place it on the top.
            '
            'I am explicitly calling MyBase.BringToFront() instead of Me.BringToFront() because
            'we want to have this method be the one to handle Z Order, in case we want to keep the topmost windows
            'up toward the front.  MyBase.BringToFront always moves the object to the end of the form.Controls collection.
            MyBase.BringToFront()
            Return True
        End Function

        Function Center() As Boolean Implements ISalWindow.Center
            SalTrace.WriteLine("SalToolbar", "Center", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        Function ContextMenuSetPopup(ByVal menuName As SalContextMenu, ByVal flags As Long) As Boolean Implements ISalWindow.ContextMenuSetPopup
            SalTrace.WriteLine("SalToolbar", "ContextMenuSetPopup", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        ''' <summary>
        ''' Parents compare this constant against a type mask with a bitwise And (see GetFirstChild
        ''' and GetNextChildHelper), so a tab page matches any mask that shares a bit with
        ''' SAM_ControlType_TabPage.
        ''' </summary>
        Public ReadOnly Property ControlType() As Long Implements ISalWindow.ControlType
            Get
                Return SalConst.SAM_ControlType_TabPage
            End Get
        End Property

        Function CursorClear(ByVal lngType As Long) As Boolean Implements ISalWindow.CursorClear
            SalTrace.WriteLine("SalToolbar", "CursorClear", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        Function CursorSet(ByVal curResource As Object, ByVal lngType As Long) As Boolean Implements ISalWindow.CursorSet
            SalTrace.WriteLine("SalToolbar", "CursorSet", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        Function CursorSetFile(ByVal sFile As String, ByVal lngType As Long) As Boolean Implements ISalWindow.CursorSetFile
            SalTrace.WriteLine("SalToolbar", "CursorSetFile", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        Function CursorSet(ByVal curResource() As Byte, ByVal lngType As Long) As Boolean

        End Function

#Region " Enabled "

        ''' <summary>
        ''' Private so the base Enabled stays the public one; ISalWindow callers reach the base
        ''' value through this pass-through without changing it.
        ''' </summary>
        Private Property Enabled() As Boolean Implements ISalWindow.Enabled
            Get
                Return MyBase.Enabled
            End Get
            Set(ByVal value As Boolean)
                MyBase.Enabled = value
            End Set
        End Property

#End Region

        Function FontGet(ByRef FontName As String, ByRef Size As SalDecimal, ByRef EnhancementFlags As SalDecimal) As Boolean Implements ISalWindow.FontGet
            SalTrace.WriteLine("SalToolbar", "FontGet", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        Function FontGet(ByRef FontName As String, ByRef Size As SalDecimal, ByRef EnhancementFlags As SalLong) As Boolean Implements ISalWindow.FontGet
            SalTrace.WriteLine("SalToolbar", "FontGet", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        Function FontGet(ByRef FontName As String, ByRef Size As SalLong, ByRef EnhancementFlags As SalDecimal) As Boolean Implements ISalWindow.FontGet
            SalTrace.WriteLine("SalToolbar", "FontGet", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        Function FontGet(ByRef FontName As String, ByRef Size As SalLong, ByRef EnhancementFlags As SalLong) As Boolean Implements ISalWindow.FontGet
            SalTrace.WriteLine("SalToolbar", "FontGet", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        Function FontSet(ByVal FontName As String, ByVal Size As Long, ByVal EnhancementFlags As Long) As Boolean Implements ISalWindow.FontSet
            SalTrace.WriteLine("SalToolbar", "FontSet", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        Function FormUnitsToPixels(ByVal FormUnits As Decimal, ByVal bVertical As Boolean) As Long Implements ISalWindow.FormUnitsToPixels
            SalTrace.WriteLine("SalToolbar", "FormUnitsToPixels", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        ''' <summary>
        ''' Gives back the control's Name through the ByRef argument and always returns True.
        ''' </summary>
        Function GetItemName(ByRef strItemName As String) As Boolean Implements ISalWindow.GetItemName
            strItemName = Me.Name
            Return True
        End Function

        Function GetLocation(ByRef X As SalDecimal, ByRef Y As SalDecimal) As Boolean Implements ISalWindow.GetLocation
            SalTrace.WriteLine("SalToolbar", "GetLocation", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        ''' <summary>
        ''' Finds the nearest ancestor that implements ISalParentWindow and asks it for the next
        ''' sibling after this page that matches the mask. Such an ancestor must exist, because its
        ''' result is used without a Nothing check.
        ''' </summary>
        Function GetNextChild(ByVal lngTypeMask As Long) As ISalWindow Implements ISalWindow.GetNextChild
            Dim f As ISalParentWindow = CType(Elmerio.TD.Runtime.Wpf.Emulation.Form.GetAncestorOfType(Me, GetType(ISalParentWindow)), ISalParentWindow)
            Return f.GetNextChildHelper(Me, lngTypeMask)
        End Function

        Function GetSize(ByRef Width As SalDecimal, ByRef Height As SalDecimal) As Boolean Implements ISalWindow.GetSize
            ' Both sizes are measured in pixels and converted to form units against the form from
            ' FindForm; False selects the horizontal conversion for width and True the vertical
            ' one for height. The results go into the ByRef SalDecimal values, and the function
            ' returns True.
            Width.Value = SalWindows.PixelsToFormUnits(CLng(Utils.GetWidth(Me)), False, Me.FindForm())
            Height.Value = SalWindows.PixelsToFormUnits(CLng(Utils.GetHeight(Me)), True, Me.FindForm())
            Return True
        End Function

        Function GetState() As Long Implements ISalWindow.GetState
            SalTrace.WriteLine("SalToolbar", "GetState", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        Function GetText(ByRef Text As String, ByVal MaxLength As Long) As Long Implements ISalWindow.GetText
            SalTrace.WriteLine("SalToolbar", "GetText", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        Function Invalidate() As Boolean Implements ISalWindow.Invalidate
            SalTrace.WriteLine("SalToolbar", "Invalidate1", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        Function MoveObject(ByVal X As Decimal, ByVal Y As Decimal) As Boolean Implements ISalWindow.MoveObject
            SalTrace.WriteLine("SalToolbar", "MoveObject", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        Public Sub OnTick(ByVal sender As Object, ByVal e As EventArgs) Implements ISalWindow.OnTick
            SalTrace.WriteLine("SalToolbar", "OnTick", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Sub

#Region " ParentForm "

        ''' <summary>
        ''' The window a class instance of the program stands for (its SAL root): when set, it
        ''' gives the parent form.
        ''' </summary>
        Private m_AltRoot As ISalWindow

        ''' <summary>
        ''' For use by subclasses: once a non-null root is set, ParentForm asks it for the form
        ''' instead of going through the tab control.
        ''' </summary>
        Protected Sub SetAltRoot(ByVal newRoot As ISalWindow)
            m_AltRoot = newRoot
        End Sub

        Public ReadOnly Property ParentForm() As ISalParentWindow Implements ISalWindow.ParentForm
            Get
                If m_AltRoot IsNot Nothing Then Return m_AltRoot.ParentForm
                ' Without an alternate root, the direct parent must be a SalTabControl. Any other
                ' parent type makes the cast throw, and a Nothing parent ends in a null access on
                ' the ParentForm call.
                Return CType(Me.ParentControl, Windows.SalTabControl).ParentForm
            End Get
        End Property

#End Region

        Function PixelsToFormUnits(ByVal NumPixels As Long, ByVal bVertical As Boolean) As Decimal Implements ISalWindow.PixelsToFormUnits
            SalTrace.WriteLine("SalToolbar", "PixelsToFormUnits", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        Function PutFocus() As Boolean Implements ISalWindow.PutFocus
            SalTrace.WriteLine("SalToolbar", "PutFocus", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        Function SalColorGet(ByVal salColorIndex As Long) As Long Implements ISalWindow.SalColorGet
            SalTrace.WriteLine("SalToolbar", "SalColorGet", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        Function SalColorSet(ByVal salColorIndex As Long, ByVal salColor As Long) As Boolean Implements ISalWindow.SalColorSet
            SalTrace.WriteLine("SalToolbar", "SalColorSet", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        Function SetLocation(ByVal X As Decimal, ByVal Y As Decimal) As Boolean Implements ISalWindow.SetLocation
            SalTrace.WriteLine("SalToolbar", "SetLocation", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        Function SetSize(ByVal Width As Decimal, ByVal Height As Decimal) As Boolean Implements ISalWindow.SetSize
            SalTrace.WriteLine("SalToolbar", "SetSize", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        Function StatusGetText(ByRef Text As String, ByVal MaxLen As Long) As Long Implements ISalWindow.StatusGetText
            SalTrace.WriteLine("SalToolbar", "StatusGetText", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        Function StatusSetText(ByVal Text As String) As Boolean Implements ISalWindow.StatusSetText
            SalTrace.WriteLine("SalToolbar", "StatusSetText", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        Private Shadows Property Text() As String Implements ISalWindow.Text
            Get
                SalTrace.WriteLine("SalToolbar", "Text1", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
                Return String.Empty
            End Get
            Set(ByVal value As String)
                SalTrace.WriteLine("SalToolbar", "Text1", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
            End Set
        End Property

        Function TrackPopupMenu(ByVal menuName As SalContextMenu, ByVal flags As Long, ByVal xPos As Long, ByVal yPos As Long) As Boolean Implements ISalWindow.TrackPopupMenu
            SalTrace.WriteLine("SalToolbar", "TrackPopupMenu", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        Function Update() As Boolean Implements ISalWindow.Update
            SalTrace.WriteLine("SalToolbar", "Update1", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

#Region " Visible "

        ''' <summary>
        ''' A private pass-through that leaves the base Visible public, giving ISalWindow callers
        ''' the base value unchanged.
        ''' </summary>
        Private Property Visible() As Boolean Implements ISalWindow.Visible
            Get
                Return MyBase.Visible
            End Get
            Set(ByVal value As Boolean)
                MyBase.Visible = value
            End Set
        End Property

#End Region

#Region " Window functions "

#Region " VisWin* private functions"

        Function VisWinGetFlags() As Long Implements ISalWindow.VisWinGetFlags
            SalTrace.WriteLine("SalToolbar", "VisWinGetFlags", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        Function VisWinGetText() As String Implements ISalWindow.VisWinGetText
            SalTrace.WriteLine("SalToolbar", "VisWinGetText", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
            Return String.Empty
        End Function

        Function VisWinSetFlags(ByVal WinFlags As Long, ByVal bState As Boolean) As Boolean Implements ISalWindow.VisWinSetFlags
            SalTrace.WriteLine("SalToolbar", "VisWinSetFlags", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        Function VisWinSetStyle(ByVal Style As Long, ByVal bState As Boolean) As Boolean Implements ISalWindow.VisWinSetStyle
            SalTrace.WriteLine("SalToolbar", "VisWinSetStyle", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        Function WindowClassName() As String Implements ISalWindow.WindowClassName
            SalTrace.WriteLine("SalToolbar", "WindowClassName", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
            Return String.Empty
        End Function

        Function WindowGetProperty(ByVal Name As String, ByRef Value As String) As Boolean Implements ISalWindow.WindowGetProperty
            SalTrace.WriteLine("SalToolbar", "WindowGetProperty", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

#End Region ' VisWin* private functions

#End Region ' Window functions

#Region " Programmatic Interface "

        Public Shadows Function GetMDI() As IVarLookupMDI Implements IVarLookupParent.GetMDI
            SalTrace.WriteLine("SalToolbar", "GetMDI", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

#End Region ' Programmatic Interface

#End Region

#Region " SalWindow Interface, Group 2 functions "

        ''' <summary>
        ''' The form is made non-top-level and placed in this page's Controls, and then it is
        ''' registered with the owning SalManagedForm's list of message receivers. This page's own
        ''' cached list is not touched. Failures are only traced: if the registration throws, the
        ''' form stays in Controls without being registered, and ParentForm must be a SalManagedForm
        ''' for the registration to succeed.
        ''' </summary>
        Public Shadows Sub AddChildForm(ByVal formWindow As SalForm) Implements ISalParentWindow.AddChildForm
            Try
                formWindow.TopLevel = False
                Controls.Add(formWindow)

                'Add the form to MessageAbleControls
                DirectCast(ParentForm, SalManagedForm).AddEmbeddedFormToMessageableControls(formWindow, True)
            Catch ex As Exception
                SalTrace.WriteLine("SalToolbar", "AddChildForm", ex.Message, System.Diagnostics.TraceLevel.Error)
            End Try
        End Sub

        Public Shadows Function FindWindow(ByVal sWindowName As String) As ISalWindow Implements ISalParentWindow.FindWindow
            SalTrace.WriteLine("SalToolbar", "FindWindow", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        Public Shadows Function GetDefButton() As SalButton Implements ISalParentWindow.GetDefButton
            SalTrace.WriteLine("SalToolbar", "GetDefButton", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the first child in Children order that implements ISalWindow and whose
        ''' ControlType has a bit in common with TypeMask. Children that are not windows are
        ''' skipped. A mask of 0 never matches, so that gives Nothing, as does a traced exception.
        ''' </summary>
        Public Shadows Function GetFirstChild(ByVal TypeMask As Long) As ISalWindow Implements ISalParentWindow.GetFirstChild
            Try
                For Each tempObj As Object In Children
                    If TypeOf tempObj Is ISalWindow Then
                        Dim tempSalWin As ISalWindow = DirectCast(tempObj, ISalWindow)
                        If (tempSalWin.ControlType And TypeMask) <> 0 Then
                            Return tempSalWin
                        End If
                    End If
                Next
            Catch ex As Exception
                SalTrace.WriteLine("SalTabPage", "GetFirstChild", ex.Message, System.Diagnostics.TraceLevel.Error) 'These errors are being hidden
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Finds curChild by reference and then scans the siblings after it for a ControlType that
        ''' shares a bit with TypeMask. Example: for children [A of type 2, B of type 4, C of type
        ''' 2], curChild A and mask 2, B is passed over because 4 And 2 is 0, and C is returned.
        ''' Exceptions are not caught here.
        ''' </summary>
        Public Shadows Function GetNextChildHelper(ByVal curChild As ISalWindow, ByVal TypeMask As Long) As ISalWindow Implements ISalParentWindow.GetNextChildHelper
            With Children
                Dim i As Integer
                For i = 0 To .Count - 1
                    ' Each child is compared by reference. A child that does not implement
                    ' ISalWindow never matches and is passed over.
                    If .Item(i) Is curChild Then
                        ' After Exit For, i points just past curChild. If curChild is never found,
                        ' the loop ends with i equal to Count, so the search below runs zero times
                        ' and the result is Nothing.
                        i += 1 'Increment this to start searching with the next element
                        Exit For
                    End If
                Next

                ' The counter keeps the position where the first loop stopped, so the search
                ' starts at the element after curChild.
                For i = i To .Count - 1
                    Dim sibling As Object = .Item(i)
                    If TypeOf sibling Is ISalWindow Then
                        Dim tempSalWin As ISalWindow = DirectCast(sibling, ISalWindow)
                        If (tempSalWin.ControlType And TypeMask) <> 0 Then
                            Return tempSalWin
                        End If
                    End If
                Next i

            End With

            Return Nothing
        End Function

        ''' <summary>
        ''' Sends to every message receiver collected by the owning SalManagedForm, not just those
        ''' on this page, so it requires ParentForm to be a SalManagedForm. The first exception from
        ''' any send, or from a change to that list during the loop, stops the remaining sends and
        ''' returns False. True means every control was sent the message.
        ''' </summary>
        Public Shadows Function SendMsgToChildren(ByVal MessageNum As Long, ByVal wParam As Object, ByVal lParam As Object) As Boolean Implements ISalParentWindow.SendMsgToChildren
            Try
                'This will run through the collection of MessageableControls of the parent Form
                Dim ctl As IMessageable
                Dim coll As List(Of IMessageable) = CType(ParentForm, SalManagedForm).MessageableControls

                For Each ctl In coll
                    SalWindows.SendMsg(ctl, MessageNum, wParam, lParam)
                Next
                Return True
            Catch ex As Exception
                SalTrace.WriteLine("SalToolbar", "SendMsgToChildren", ex.Message, System.Diagnostics.TraceLevel.Error)
                Return False
            End Try
        End Function

        Public Shadows Function SetDefButton(ByRef objButton As Elmerio.TD.Runtime.Wpf.Emulation.IButtonControl) As Boolean Implements ISalParentWindow.SetDefButton
            SalTrace.WriteLine("SalToolbar", "SetDefButton", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
            Return False
        End Function

        Public Shadows Function VisWinClearAllEditFlags() As Long Implements ISalParentWindow.VisWinClearAllEditFlags
            SalTrace.WriteLine("SalToolbar", "VisWinClearAllEditFlags", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
            Return 0
        End Function

        Public Shadows Function VisWinClearAllFields() As Long Implements ISalParentWindow.VisWinClearAllFields
            SalTrace.WriteLine("SalToolbar", "VisWinClearAllFields", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
            Return 0
        End Function

        Public Shadows Function VisWinGetHandle(ByVal sContext As String, ByVal nWindowType As Long) As ISalWindow Implements ISalParentWindow.VisWinGetHandle
            SalTrace.WriteLine("SalToolbar", "VisWinGetHandle", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
            Return Nothing
        End Function

        Public Shadows Function VisWinIsRequiredFieldNull() As ISalWindow Implements ISalParentWindow.VisWinIsRequiredFieldNull
            SalTrace.WriteLine("SalToolbar", "VisWinIsRequiredFieldNull", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
            Return Nothing
        End Function

#End Region ' SalWindow Interface, Group 2 functions
    End Class
End Namespace
