Option Strict On
Option Explicit On

Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows
	''' <summary>
	''' Docking toolbar that hosts child forms and forwards messages to them. Child lookup and
	''' messaging need the parent to be a SalManagedForm. Most ISalWindow members only trace a
	''' warning.
	''' </summary>
	Public Class SalToolbar
		Inherits Elmerio.TD.Runtime.Wpf.Emulation.ToolBar
        Implements ISalParentWindow
        Implements IVarLookupControl
        Implements IMessageable

        Private ControlsTabStopDictionary As Dictionary(Of System.Windows.Forms.Control, Boolean)

		Public Sub New()
            MyBase.New()
			' Starts docked at the top and 50 high, which matches the DefaultValue of Thickness.
			MyBase.Dock = Elmerio.TD.Runtime.Wpf.Emulation.DockStyle.Top
            ' The dock is set through MyBase just before this line, so the overriding Dock setter
            ' and its thickness carry-over do not run during construction. With the dock at Top,
            ' this Height is also what Thickness reports.
            Me.Height = 50
        End Sub

        ''' <summary>
        ''' Overridden only to add Browsable(False), which hides the property from the designer's
        ''' property grid. The getter and setter pass straight through to the base, so behaviour is
        ''' unchanged.
        ''' </summary>
        <System.ComponentModel.Browsable(False)>
        Public Overrides Property AllowDrop As Boolean
            Get
                Return MyBase.AllowDrop
            End Get
            Set(ByVal value As Boolean)
                MyBase.AllowDrop = value
            End Set
        End Property

        <System.ComponentModel.Browsable(False)>
        Public Overrides Property Anchor As Elmerio.TD.Runtime.Wpf.Emulation.AnchorStyles
            Get
                ' Always reports Nothing and ignores assignments, so anchoring has no effect on
                ' the toolbar.
                Return Nothing
            End Get
            Set(ByVal value As Elmerio.TD.Runtime.Wpf.Emulation.AnchorStyles)
            End Set
        End Property

        ''' <summary>
        ''' As with AllowDrop, the override exists to attach Browsable(False), and reads and writes
        ''' reach the base property unchanged.
        ''' </summary>
        <System.ComponentModel.Browsable(False)>
        Public Overrides Property AutoScroll As Boolean
            Get
                Return MyBase.AutoScroll
            End Get
            Set(ByVal value As Boolean)
                MyBase.AutoScroll = value
            End Set
        End Property

        ''' <summary>
        ''' Shadows rather than Overrides hides the base member only by name. Code holding a
        ''' base-typed reference calls the base BackgroundImage directly, but both paths end at the
        ''' same stored image.
        ''' </summary>
        <System.ComponentModel.Browsable(False)>
        Public Shadows Property BackgroundImage As System.Drawing.Image
            Get
                Return MyBase.BackgroundImage()
            End Get
            Set(value As System.Drawing.Image)
                MyBase.BackgroundImage = value
            End Set
        End Property

        <System.ComponentModel.Browsable(False)>
        Public Shadows Property ContextMenu() As SalContextMenu
            Get
                ' DirectCast throws InvalidCastException if the element's menu is not a
                ' SalContextMenu. A menu of Nothing passes through.
                Return DirectCast(CType(Me, System.Windows.FrameworkElement).ContextMenu, SalContextMenu)
            End Get
            Set(ByVal value As SalContextMenu)
                ' The cast to FrameworkElement selects the WPF ContextMenu property instead of
                ' this shadowing one, so neither accessor calls itself recursively. Get and set
                ' share one storage slot.
                CType(Me, System.Windows.FrameworkElement).ContextMenu = value
            End Set
        End Property

        Public Sub InitializeDockinig()

        End Sub

        Public Overrides Property Dock As Elmerio.TD.Runtime.Wpf.Emulation.DockStyle
            Get
                Return MyBase.Dock()
            End Get
            Set(ByVal value As Elmerio.TD.Runtime.Wpf.Emulation.DockStyle)
                ' The thickness along the current dock axis is captured before the dock changes,
                ' so it carries over to the new axis. Example: docked Top with Height 50, then set
                ' to Left, gives Width 50.
                Dim cacheThickness As Double
                If MyBase.Dock = Wpf.Emulation.DockStyle.Top Or MyBase.Dock = Wpf.Emulation.DockStyle.Bottom Then
                    cacheThickness = MyBase.Height
                Else
                    ' Every dock other than Top or Bottom lands here, including Fill and None, so
                    ' a toolbar that somehow holds one of those caches its Width.
                    cacheThickness = MyBase.Width
                End If


                ' Fill and None are ignored, and the toolbar keeps its previous dock.
                If value = Wpf.Emulation.DockStyle.Fill Or value = Wpf.Emulation.DockStyle.None Then
                    ' Exit Property leaves before the base dock is written, so the size is not
                    ' touched either. Setting Fill on a toolbar docked Left with Width 80 keeps
                    ' Left and 80.
                    Exit Property
                Else
                    ' After this write, MyBase.Dock holds the new value, and the axis test below
                    ' reads it, not the cached one.
                    MyBase.Dock() = value
                End If

                ' Nothing is reapplied when the cached size is NaN, since CInt cannot convert NaN.
                If Not Double.IsNaN(cacheThickness) Then
                    If MyBase.Dock = Wpf.Emulation.DockStyle.Top Or MyBase.Dock = Wpf.Emulation.DockStyle.Bottom Then
                        ' CInt rounds to nearest with ties to even, so a cached 50.5 becomes 50
                        ' and 51.5 becomes 52. Moving from Top to Bottom stays on the same axis
                        ' and simply writes back the old height.
                        MyBase.Height = CInt(cacheThickness)
                    Else
                        ' Left and Right receive the cached value as Width. Going from Left with
                        ' Width 80 to Top gives Height 80.
                        MyBase.Width = CInt(cacheThickness)
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Maps to Height when docked Top or Bottom and to Width for any other dock. Reads are
        ''' rounded through CInt.
        ''' </summary>
        <System.ComponentModel.Category("Layout")>
        <System.ComponentModel.Description("The width or height of the toolbar, depending on where its docked.")>
        <System.ComponentModel.Browsable(True)>
        <System.ComponentModel.DefaultValue(50)>
        Public Property Thickness() As Integer
            Get
                If MyBase.Dock = Wpf.Emulation.DockStyle.Top Or MyBase.Dock = Wpf.Emulation.DockStyle.Bottom Then
                    ' CInt throws OverflowException on NaN, and this getter has no handler, so
                    ' reading Thickness before the active axis has a size propagates the
                    ' exception.
                    Return CInt(MyBase.Height)
                Else
                    Return CInt(MyBase.Width)
                End If
            End Get
            Set(ByVal intValue As Integer)
                If MyBase.Dock = Wpf.Emulation.DockStyle.Top Or MyBase.Dock = Wpf.Emulation.DockStyle.Bottom Then
                    ' Writing Thickness never changes the dock. It resizes only the axis the
                    ' current dock selects, and the other dimension keeps its value.
                    MyBase.Height = intValue
                Else
                    MyBase.Width = intValue
                End If
            End Set
        End Property


        ''' <summary>
        ''' Shared, so one setting applies to every toolbar. It defaults to True.
        ''' </summary>
        <System.ComponentModel.Browsable(False)>
        Public Shared Property PreventTabbingOntoToolbar As Boolean = True


        ' Events

        Public Event Create(ByVal WindowsMsgArgs As WindowsMsgEventArgs) '4097

		''' <summary>
		''' Runs only when no Create handler marked the message Processed. It is empty here and is
		''' meant to be overridden.
		''' </summary>
		Protected Overridable Sub OnCreate(ByVal WindowsMsgArgs As WindowsMsgEventArgs)

		End Sub

#Region "NO-OP Interface Members, do not use"

		''' <summary>
		''' Most members from here to the region end only trace a warning. Functions without a
		''' Return yield the type's default: Nothing, False or 0.
		''' </summary>
		Public Function LateGet(ByVal varName As String) As Object Implements IVarLookupControl.LateGet
			SalTrace.WriteLine("SalToolbar", "LateGet", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
			Return Nothing
		End Function

        ''' <summary>
        ''' The errorOnNotFound flag is not read, so the result is Nothing whether or not the caller
        ''' asked for an error.
        ''' </summary>
        Public Function LateGet(varName As String, errorOnNotFound As Boolean) As Object Implements IVarLookupControl.LateGet
            SalTrace.WriteLine("SalToolbar", "LateGet", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
            Return Nothing
        End Function

        ''' <summary>
        ''' The value is discarded after the trace, and no variable is created or changed.
        ''' </summary>
        Public Sub LateSet(ByVal varName As String, ByVal newValue As Object) Implements IVarLookupControl.LateSet
			SalTrace.WriteLine("SalToolbar", "LateSet", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
		End Sub

        ''' <summary>
        ''' As with the two-argument overload, errorOnNotFound is ignored and nothing is stored.
        ''' </summary>
        Public Sub LateSet(varName As String, newValue As Object, errorOnNotFound As Boolean) Implements IVarLookupControl.LateSet
            SalTrace.WriteLine("SalToolbar", "LateSet", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Sub

        ''' <summary>
        ''' Only message 4097 is handled. Other messages pass through without effect.
        ''' </summary>
        Public Shadows Sub FireClassEvent(ByRef MsgEventArgs As WindowsMsgEventArgs) Implements IMessageable.FireClassEvent
			' Shadows hides any base FireClassEvent by name, so a call through a base-typed
			' reference does not reach this method. Calls through IMessageable do, by the
			' Implements mapping. ByRef lets the callee replace the caller's args reference,
			' though this body never reassigns it.
			Select Case MsgEventArgs.Message
				Case SalWindows.SAM_Create 'Create
					' OnCreate receives the same args object the Create handlers saw, so an
					' override can read anything they stored on it.
					OnCreate(MsgEventArgs)
			End Select
		End Sub

		''' <summary>
		''' Create subscribers see message 4097 first. Setting Processed to True on the args skips
		''' FireClassEvent, and therefore OnCreate.
		''' </summary>
		Public Sub FireNativeEvent(ByRef MsgEventArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs) Implements IMessageable.FireNativeEvent
			Select Case MsgEventArgs.Message
				Case SalWindows.SAM_Create 'Create
					' RaiseEvent calls the handlers synchronously in subscription order and does
					' nothing when there are none. With no subscriber, Processed keeps whatever
					' value the caller passed in.
					RaiseEvent Create(MsgEventArgs)
			End Select
			' The check runs for every message, not only 4097. FireClassEvent acts only on 4097,
			' so other messages reach no handler on either path.
			If MsgEventArgs.Processed = False Then
				FireClassEvent(MsgEventArgs)
			End If
		End Sub

		Public Sub FireUserEvent(ByRef MsgEventArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs) Implements IMessageable.FireUserEvent
			' User-defined messages are dropped after this trace, so none of them reaches OnCreate
			' or the Create event.
			SalTrace.WriteLine("SalToolbar", "FireUserEvent", "Method not implemented", System.Diagnostics.TraceLevel.Warning)

		End Sub

        ''' <summary>
        ''' Always returns 0.
        ''' </summary>
        Public ReadOnly Property hwnd() As Integer Implements IMessageable.hwnd
            Get
                ' The getter has no Return statement, so after the trace it yields Integer's
                ' default.
                SalTrace.WriteLine("SalToolbar", "hwnd", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
            End Get
        End Property

		''' <summary>
		''' Always reports success.
		''' </summary>
		Public Function BringWindowToTop() As Boolean Implements ISalWindow.BringWindowToTop

            ' The Boolean result does not depend on BringToFront; any exception from it
            ' propagates, because there is no handler here.
            BringToFront()
            Return True
		End Function

		Public Function Center() As Boolean Implements ISalWindow.Center
			' Center leaves the toolbar where its dock places it and returns False.
			SalTrace.WriteLine("SalToolbar", "Center", "Method not implemented", System.Diagnostics.TraceLevel.Warning)

		End Function

		''' <summary>
		''' The popup menu is not stored. The ContextMenu property above is the only menu this class
		''' keeps.
		''' </summary>
		Public Function ContextMenuSetPopup(ByVal menuName As SalContextMenu, ByVal flags As Long) As Boolean Implements ISalWindow.ContextMenuSetPopup
			SalTrace.WriteLine("SalToolbar", "ContextMenuSetPopup", "Method not implemented", System.Diagnostics.TraceLevel.Warning)

		End Function

        ''' <summary>
        ''' Fixed type code. GetFirstChild on a parent matches it against a TypeMask with a bitwise
        ''' And.
        ''' </summary>
        Public ReadOnly Property ControlType() As Long Implements ISalWindow.ControlType
            Get
                ' 2097152 has a single bit set (2 to the 21st power), so a TypeMask matches the
                ' toolbar only when that bit is present. Mask 2097152 matches; mask 3 does not.
                Return 2097152
            End Get
        End Property

        ''' <summary>
        ''' Returns False after the trace, and no cursor state is changed.
        ''' </summary>
        Public Function CursorClear(ByVal lngType As Long) As Boolean Implements ISalWindow.CursorClear
            SalTrace.WriteLine("SalToolbar", "CursorClear", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        Public Overloads Function CursorSet(ByVal curResource As Object, ByVal lngType As Long) As Boolean Implements ISalWindow.CursorSet
            SalTrace.WriteLine("SalToolbar", "CursorSet", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        ''' <summary>
        ''' Shadows hides any base CursorSetFile by name. The file is never opened, and the result
        ''' is False.
        ''' </summary>
        Public Shadows Function CursorSetFile(ByVal sFile As String, ByVal lngType As Long) As Boolean Implements ISalWindow.CursorSetFile
            SalTrace.WriteLine("SalToolbar", "CursorSetFile", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        ''' <summary>
        ''' Not mapped to ISalWindow and, unlike its neighbours, writes no trace. It returns False
        ''' without reading the bytes.
        ''' </summary>
        Public Overloads Function CursorSet(ByVal curResource() As Byte, ByVal lngType As Long) As Boolean

        End Function

        ''' <summary>
        ''' Private, so it is reachable only through ISalWindow. The getter returns False.
        ''' </summary>
        Private Property Enabled As Boolean Implements ISalWindow.Enabled
            Get
                ' The getter has no Return, so ISalWindow callers read False whatever the
                ' control's real enabled state is.
                SalTrace.WriteLine("SalToolbar", "Enabled1", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
            End Get
            Set(value As Boolean)
                ' The assigned value is ignored, so enabling or disabling through ISalWindow
                ' changes nothing.
                SalTrace.WriteLine("SalToolbar", "Enabled1", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
            End Set
        End Property

        ''' <summary>
        ''' The four FontGet overloads differ only in whether Size and EnhancementFlags are
        ''' SalDecimal or SalLong. None writes its ByRef arguments, so caller variables keep their
        ''' prior contents, and each returns False.
        ''' </summary>
        Public Overloads Function FontGet(ByRef FontName As String, ByRef Size As SalDecimal, ByRef EnhancementFlags As SalDecimal) As Boolean Implements ISalWindow.FontGet
            SalTrace.WriteLine("SalToolbar", "FontGet", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        Public Overloads Function FontGet(ByRef FontName As String, ByRef Size As SalDecimal, ByRef EnhancementFlags As SalLong) As Boolean Implements ISalWindow.FontGet
            SalTrace.WriteLine("SalToolbar", "FontGet", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        Public Overloads Function FontGet(ByRef FontName As String, ByRef Size As SalLong, ByRef EnhancementFlags As SalDecimal) As Boolean Implements ISalWindow.FontGet
            SalTrace.WriteLine("SalToolbar", "FontGet", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        Public Overloads Function FontGet(ByRef FontName As String, ByRef Size As SalLong, ByRef EnhancementFlags As SalLong) As Boolean Implements ISalWindow.FontGet
            SalTrace.WriteLine("SalToolbar", "FontGet", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        ''' <summary>
        ''' The font is not changed; the result is False.
        ''' </summary>
        Public Function FontSet(ByVal FontName As String, ByVal Size As Long, ByVal EnhancementFlags As Long) As Boolean Implements ISalWindow.FontSet
            SalTrace.WriteLine("SalToolbar", "FontSet", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        ''' <summary>
        ''' Returns 0 pixels for any input. GetSize below does its own conversion through SalWindows
        ''' instead of using this class's members.
        ''' </summary>
        Public Function FormUnitsToPixels(ByVal FormUnits As Decimal, ByVal bVertical As Boolean) As Long Implements ISalWindow.FormUnitsToPixels
            SalTrace.WriteLine("SalToolbar", "FormUnitsToPixels", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        ''' <summary>
        ''' Returns the control Name and always reports success.
        ''' </summary>
        Public Function GetItemName(ByRef strItemName As String) As Boolean Implements ISalWindow.GetItemName
            ' The ByRef parameter is overwritten in the caller's variable before True is returned.
            strItemName = Name
            Return True
        End Function

        ''' <summary>
        ''' X and Y are left as the caller passed them, and the result is False, so callers should
        ''' not read a location from them.
        ''' </summary>
        Public Function GetLocation(ByRef X As SalDecimal, ByRef Y As SalDecimal) As Boolean Implements ISalWindow.GetLocation
            SalTrace.WriteLine("SalToolbar", "GetLocation", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        Public Function GetNextChild(ByVal lngTypeMask As Long) As ISalWindow Implements ISalWindow.GetNextChild
            SalTrace.WriteLine("SalToolbar", "GetNextChild", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
            ' Child iteration through this window ends at once. Children placed on the toolbar are
            ' walked through the parent-window members further down.
            Return Nothing
        End Function

        ''' <summary>
        ''' Converts the pixel size into form units of the containing form. The Boolean argument
        ''' selects the vertical axis for Height.
        ''' </summary>
        Public Function GetSize(ByRef Width As SalDecimal, ByRef Height As SalDecimal) As Boolean Implements ISalWindow.GetSize
            ' Both axes are measured against the same form from FindForm. Pixel sizes go through
            ' CLng, which rounds to nearest with ties to even, so 120.5 pixels becomes 120 before
            ' conversion. The results are written through Value on the ByRef arguments.
            Width.Value = SalWindows.PixelsToFormUnits(CLng(Elmerio.TD.Runtime.Wpf.Emulation.Utils.GetWidth(Me)), False, FindForm)
            Height.Value = SalWindows.PixelsToFormUnits(CLng(Elmerio.TD.Runtime.Wpf.Emulation.Utils.GetHeight(Me)), True, FindForm)
            Return True
        End Function

        ''' <summary>
        ''' The getter has no Return and yields 0.
        ''' </summary>
        Public Function GetState() As Long Implements ISalWindow.GetState
			SalTrace.WriteLine("SalToolbar", "GetState", "Method not implemented", System.Diagnostics.TraceLevel.Warning)

		End Function

		''' <summary>
		''' The Text argument is not written, and the Long result is 0.
		''' </summary>
		Public Function GetText(ByRef Text As String, ByVal MaxLength As Long) As Long Implements ISalWindow.GetText
			SalTrace.WriteLine("SalToolbar", "GetText", "Method not implemented", System.Diagnostics.TraceLevel.Warning)

		End Function
        ''' <summary>
        ''' No repaint is requested; the result is False.
        ''' </summary>
        Public Function Invalidate() As Boolean Implements ISalWindow.Invalidate
            SalTrace.WriteLine("SalToolbar", "Invalidate1", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        ''' <summary>
        ''' The toolbar's position stays under dock control, and the result is False.
        ''' </summary>
        Public Function MoveObject(ByVal X As Decimal, ByVal Y As Decimal) As Boolean Implements ISalWindow.MoveObject
			SalTrace.WriteLine("SalToolbar", "MoveObject", "Method not implemented", System.Diagnostics.TraceLevel.Warning)

		End Function

		''' <summary>
		''' SalTimer.TimerSet wires a timer's Tick to the OnTick of the window passed in, so a timer
		''' set for this toolbar only produces this trace on each tick.
		''' </summary>
		Public Sub OnTick(ByVal sender As Object, ByVal e As EventArgs) Implements ISalWindow.OnTick
			SalTrace.WriteLine("SalToolbar", "OnTick", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
		End Sub

        ''' <summary>
        ''' The window a class instance of the program stands for (its SAL root): when set, it
        ''' gives the parent form.
        ''' </summary>
        Private m_AltRoot As ISalWindow

        ''' <summary>
        ''' Protected, so only derived classes can redirect ParentForm. Passing Nothing restores the
        ''' lookup through ParentControl.
        ''' </summary>
        Protected Sub SetAltRoot(ByVal newRoot As ISalWindow)
            m_AltRoot = newRoot
        End Sub

        ''' <summary>
        ''' Nothing when the direct parent is not an ISalParentWindow. The members below cast this
        ''' to SalManagedForm.
        ''' </summary>
        Public ReadOnly Property ParentForm As ISalParentWindow Implements ISalWindow.ParentForm
            Get
                ' The alternate root takes priority and is asked for its own ParentForm, so the
                ' result is that window's parent, not this control's.
                If m_AltRoot IsNot Nothing Then Return m_AltRoot.ParentForm
                ' TypeOf is False for Nothing, so a toolbar with no parent control yields Nothing.
                If TypeOf ParentControl Is ISalParentWindow Then
                    Return DirectCast(ParentControl, Elmerio.TD.Runtime.Windows.ISalParentWindow)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Returns 0 for any pixel count; the containing-form conversion used by GetSize is in
        ''' SalWindows.
        ''' </summary>
        Public Function PixelsToFormUnits(ByVal NumPixels As Long, ByVal bVertical As Boolean) As Decimal Implements ISalWindow.PixelsToFormUnits
            SalTrace.WriteLine("SalToolbar", "PixelsToFormUnits", "Method not implemented", System.Diagnostics.TraceLevel.Warning)

        End Function

        ''' <summary>
        ''' Focus is not moved; the result is False.
        ''' </summary>
        Public Function PutFocus() As Boolean Implements ISalWindow.PutFocus
            SalTrace.WriteLine("SalToolbar", "PutFocus", "Method not implemented", System.Diagnostics.TraceLevel.Warning)

        End Function

        ''' <summary>
        ''' Returns 0 for every colour index.
        ''' </summary>
        Public Function SalColorGet(ByVal salColorIndex As Long) As Long Implements ISalWindow.SalColorGet
            SalTrace.WriteLine("SalToolbar", "SalColorGet", "Method not implemented", System.Diagnostics.TraceLevel.Warning)

        End Function

        ''' <summary>
        ''' No colour is stored, so a later SalColorGet still returns 0.
        ''' </summary>
        Public Function SalColorSet(ByVal salColorIndex As Long, ByVal salColor As Long) As Boolean Implements ISalWindow.SalColorSet
            SalTrace.WriteLine("SalToolbar", "SalColorSet", "Method not implemented", System.Diagnostics.TraceLevel.Warning)

        End Function

        ''' <summary>
        ''' The location is not changed, and the dock continues to position the toolbar.
        ''' </summary>
        Public Function SetLocation(ByVal X As Decimal, ByVal Y As Decimal) As Boolean Implements ISalWindow.SetLocation
            SalTrace.WriteLine("SalToolbar", "SetLocation", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        ''' <summary>
        ''' No size is applied. Thickness is the member that resizes the toolbar along its dock
        ''' axis.
        ''' </summary>
        Public Function SetSize(ByVal Width As Decimal, ByVal Height As Decimal) As Boolean Implements ISalWindow.SetSize
            SalTrace.WriteLine("SalToolbar", "SetSize", "Method not implemented", System.Diagnostics.TraceLevel.Warning)

        End Function

        ''' <summary>
        ''' The Text argument is not written; the result is 0.
        ''' </summary>
        Public Function StatusGetText(ByRef Text As String, ByVal MaxLen As Long) As Long Implements ISalWindow.StatusGetText
            SalTrace.WriteLine("SalToolbar", "StatusGetText", "Method not implemented", System.Diagnostics.TraceLevel.Warning)

        End Function

        ''' <summary>
        ''' The status text is discarded; the result is False.
        ''' </summary>
        Public Function StatusSetText(ByVal Text As String) As Boolean Implements ISalWindow.StatusSetText
            SalTrace.WriteLine("SalToolbar", "StatusSetText", "Method not implemented", System.Diagnostics.TraceLevel.Warning)

        End Function

        ''' <summary>
        ''' The getter returns an empty string and the setter discards the value.
        ''' </summary>
        Public Shadows Property Text() As String Implements ISalWindow.Text
            Get
                ' Shadows hides the base Text by name. Base-typed callers reach the base property,
                ' while ISalWindow callers always read an empty string here.
                SalTrace.WriteLine("SalToolbar", "Text1", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
                Return String.Empty
            End Get
            Set(ByVal Value As String)
                ' The value is dropped, so a later read through this property still returns an
                ' empty string.
                SalTrace.WriteLine("SalToolbar", "Text1", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
            End Set
        End Property

        ''' <summary>
        ''' No menu is shown, and the coordinates are not read.
        ''' </summary>
        Public Function TrackPopupMenu(ByVal menuName As SalContextMenu, ByVal flags As Long, ByVal xPos As Long, ByVal yPos As Long) As Boolean Implements ISalWindow.TrackPopupMenu
            SalTrace.WriteLine("SalToolbar", "TrackPopupMenu", "Method not implemented", System.Diagnostics.TraceLevel.Warning)

        End Function

        ''' <summary>
        ''' No update happens; the result is False.
        ''' </summary>
        Public Function Update() As Boolean Implements ISalWindow.Update
            SalTrace.WriteLine("SalToolbar", "Update1", "Method not implemented", System.Diagnostics.TraceLevel.Warning)

        End Function

        ''' <summary>
        ''' The getter returns False regardless of the actual visibility.
        ''' </summary>
        Public Shadows Property Visible() As Boolean Implements ISalWindow.Visible
            Get
                ' Visibility is never read. The getter has no Return, so callers see Boolean's
                ' default.
                SalTrace.WriteLine("SalToolbar", "Visible1", "Method not implemented", System.Diagnostics.TraceLevel.Warning)

            End Get
            Set(ByVal value As Boolean)
                ' The actual visibility is not changed by this setter.
                SalTrace.WriteLine("SalToolbar", "Visible1", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
            End Set
        End Property

        ''' <summary>
        ''' Returns 0 flags.
        ''' </summary>
        Public Function VisWinGetFlags() As Long Implements ISalWindow.VisWinGetFlags
            SalTrace.WriteLine("SalToolbar", "VisWinGetFlags", "Method not implemented", System.Diagnostics.TraceLevel.Warning)

        End Function

        Public Function VisWinGetText() As String Implements ISalWindow.VisWinGetText
            SalTrace.WriteLine("SalToolbar", "VisWinGetText", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
            ' The same empty result comes back for every call, whatever the toolbar's state.
            Return System.String.Empty

        End Function

        ''' <summary>
        ''' Flags are not stored, so VisWinGetFlags still reports 0 afterwards.
        ''' </summary>
        Public Function VisWinSetFlags(ByVal WinFlags As Long, ByVal bState As Boolean) As Boolean Implements ISalWindow.VisWinSetFlags
            SalTrace.WriteLine("SalToolbar", "VisWinSetFlags", "Method not implemented", System.Diagnostics.TraceLevel.Warning)

        End Function

        ''' <summary>
        ''' The style is not applied; the result is False.
        ''' </summary>
        Public Function VisWinSetStyle(ByVal Style As Long, ByVal bState As Boolean) As Boolean Implements ISalWindow.VisWinSetStyle
            SalTrace.WriteLine("SalToolbar", "VisWinSetStyle", "Method not implemented", System.Diagnostics.TraceLevel.Warning)

        End Function


        Public Function WindowClassName() As String Implements ISalWindow.WindowClassName
            SalTrace.WriteLine("SalToolbar", "WindowClassName", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
            ' Callers that branch on the class name get the same empty value for every toolbar.
            Return System.String.Empty
        End Function

        ''' <summary>
        ''' Value is left as passed, and the result is False.
        ''' </summary>
        Public Function WindowGetProperty(ByVal Name As String, ByRef Value As String) As Boolean Implements ISalWindow.WindowGetProperty
            SalTrace.WriteLine("SalToolbar", "WindowGetProperty", "Method not implemented", System.Diagnostics.TraceLevel.Warning)

        End Function


		Public Function GetMDI() As Elmerio.TD.Runtime.SalSystem.IVarLookupMDI Implements IVarLookupParent.GetMDI
			SalTrace.WriteLine("SalToolbar", "GetMDI", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
			' No MDI lookup is attempted.
			Return Nothing
		End Function

#End Region

        ' Methods

        '--------------------------------------------------------------------
        ' Name:         AddChildForm
        '--------------------------------------------------------------------
        Public Sub AddChildForm(ByVal formWindow As SalForm) Implements ISalParentWindow.AddChildForm
            Try
                ' The form must stop being top-level before it can be added as a child control, so
                ' this comes before Controls.Add. If the parent is not a SalManagedForm, the
                ' failure is traced after the Add. The form then stays in Controls but is not
                ' registered.
                formWindow.TopLevel = False
                Me.Controls.Add(formWindow)
                ' ParentForm is Nothing when the parent is not a parent window. The member call on
                ' that Nothing then throws NullReferenceException, which the Catch traces like a
                ' failed cast.
                CType(Me.ParentForm, SalManagedForm).AddEmbeddedFormToMessageableControls(formWindow, True)
            Catch e As Exception
                ' Only the message is traced. This is a Sub, so the caller receives no failure
                ' signal.
                SalTrace.WriteLine("SalToolbar", "AddChildForm", e.Message, System.Diagnostics.TraceLevel.Error)
            End Try
        End Sub

        '--------------------------------------------------------------------
        ' Name:         FindWindow
        '--------------------------------------------------------------------
        Public Function FindWindow(ByVal sWindowName As String) As ISalWindow Implements ISalParentWindow.FindWindow
            ' No search is made; the result is Nothing for any name.
            SalTrace.WriteLine("SalToolbar", "FindWindow", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
        End Function

        '--------------------------------------------------------------------
        ' Name:         GetDefButton
        '--------------------------------------------------------------------
        Public Function GetDefButton() As SalButton Implements ISalParentWindow.GetDefButton
            ' The result is Nothing, so callers find no default button on a toolbar.
            SalTrace.WriteLine("SalToolbar", "GetDefButton", "Method not implemented", System.Diagnostics.TraceLevel.Warning)

        End Function

        '--------------------------------------------------------------------
        ' Name:         GetFirstChild
        '--------------------------------------------------------------------
        Public Function GetFirstChild(ByVal TypeMask As Long) As ISalWindow Implements ISalParentWindow.GetFirstChild

            Try
                ' The toolbar's children are the tail of the parent's MessageableControls,
                ' starting at m_ToolbarChildrenIndex. An index of -1 means there are none.
                Dim lControls As List(Of IMessageable) = CType(Me.ParentForm, SalManagedForm).MessageableControls
                ' The index is read from the managed form on each call, so children registered
                ' since the previous call are included.
                Dim index As Integer = CType(Me.ParentForm, SalManagedForm).m_ToolbarChildrenIndex

                If index > -1 Then
                    ' When index is past the end of the list, highBound is below it, the loop body
                    ' never runs, and Nothing is returned.
                    Dim highBound As Integer = lControls.Count - 1
                    Dim c As ISalWindow
                    For i As Integer = index To highBound
                        ' TryCast yields Nothing for messageable entries that are not windows, so
                        ' those are skipped instead of raising an error.
                        c = TryCast(lControls.Item(i), ISalWindow)
                        If Not c Is Nothing Then
                            ' The first child sharing any bit with TypeMask wins. Example: mask 3
                            ' matches types 1, 2 or 3. Exceptions, such as a parent that is not a
                            ' SalManagedForm, are traced and yield Nothing.
                            If (c.ControlType And TypeMask) <> 0 Then
                                Return c
                            End If
                        End If
                    Next
                End If

            Catch e As Exception
                Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("SalToolbar", "GetFirstChild", e.Message, System.Diagnostics.TraceLevel.Error)
            End Try

            ' Reached when the index is -1, when no entry shares a bit with TypeMask, or after an
            ' exception was traced.
            Return Nothing
        End Function

        '--------------------------------------------------------------------
        ' Name:         GetNextChildHelper
        '--------------------------------------------------------------------
        Public Function GetNextChildHelper(ByVal curChild As ISalWindow, ByVal TypeMask As Long) As ISalWindow Implements ISalParentWindow.GetNextChildHelper
            ' Returns Nothing, so walking past the first child through this toolbar stops here.
            SalTrace.WriteLine("SalToolbar", "GetNextChildHelper", "Method not implemented", System.Diagnostics.TraceLevel.Warning)

        End Function

        '--------------------------------------------------------------------
        ' Name:         SendMsgToChildren
        '--------------------------------------------------------------------
        Public Function SendMsgToChildren(ByVal MessageNum As Long, ByVal wParam As Object, ByVal lParam As Object) As Boolean Implements ISalParentWindow.SendMsgToChildren
            ' Sends to every entry from m_ToolbarChildrenIndex to the end of the list, in order.
            ' Returns True even when there are no children. An exception from any send stops the
            ' loop, so later children miss the message, and returns False.
            Try
                ' A parent that is not a SalManagedForm fails this cast, and the Catch then traces
                ' the error and returns False.
                Dim lControls As List(Of IMessageable) = CType(Me.ParentForm, SalManagedForm).MessageableControls
                Dim index As Integer = CType(Me.ParentForm, SalManagedForm).m_ToolbarChildrenIndex

                If index <> -1 Then
                    Dim highBound As Integer = lControls.Count - 1
                    For i As Integer = index To highBound
                        ' Every child receives the same wParam and lParam objects. If one is a
                        ' mutable reference type, changes made by an earlier child are visible to
                        ' later ones.
                        SalWindows.SendMsg(lControls(i), MessageNum, wParam, lParam)
                    Next
                End If
                ' True is returned after the loop, including when index is -1 and nothing was
                ' sent.
                Return True

            Catch e As Exception
                Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("SalToolbar", "SendMsgToChildren", e.Message, System.Diagnostics.TraceLevel.Error)
            End Try
            ' Reached only after a traced exception.
            Return False
        End Function

        '--------------------------------------------------------------------
        ' Name:         SetDefButton
        '--------------------------------------------------------------------
        Public Function SetDefButton(ByRef objButton As IButtonControl) As Boolean Implements ISalParentWindow.SetDefButton
            ' objButton is not changed and no default button is stored; the result is False.
            SalTrace.WriteLine("SalToolbar", "SetDefButton", "Method not implemented", System.Diagnostics.TraceLevel.Warning)

        End Function

        '--------------------------------------------------------------------
        ' Name:         VisWinClearAllEditFlags
        '--------------------------------------------------------------------
        Public Function VisWinClearAllEditFlags() As Long Implements ISalParentWindow.VisWinClearAllEditFlags
            SalTrace.WriteLine("SalToolbar", "VisWinClearAllEditFlags", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
			' Always returns 0.
			Return 0
        End Function

        '--------------------------------------------------------------------
        ' Name:         VisWinClearAllFields
        '--------------------------------------------------------------------
        Public Function VisWinClearAllFields() As Long Implements ISalParentWindow.VisWinClearAllFields
            SalTrace.WriteLine("SalToolbar", "VisWinClearAllFields", "Method not implemented", System.Diagnostics.TraceLevel.Warning)
			' Always returns 0.
			Return 0
        End Function

        '--------------------------------------------------------------------
        ' Name:         VisWinGetHandle
        '--------------------------------------------------------------------
        Public Function VisWinGetHandle(ByVal sContext As String, ByVal nWindowType As Long) As ISalWindow Implements ISalParentWindow.VisWinGetHandle
            ' Returns Nothing for every context and window type.
            SalTrace.WriteLine("SalToolbar", "VisWinGetHandle", "Method not implemented", System.Diagnostics.TraceLevel.Warning)

        End Function

        '--------------------------------------------------------------------
        ' Name:         VisWinIsRequiredFieldNull
        '--------------------------------------------------------------------
        Public Function VisWinIsRequiredFieldNull() As ISalWindow Implements ISalParentWindow.VisWinIsRequiredFieldNull
            ' Returns Nothing, which reads as no required field being empty.
            SalTrace.WriteLine("SalToolbar", "VisWinIsRequiredFieldNull", "Method not implemented", System.Diagnostics.TraceLevel.Warning)

        End Function

		''' <summary>
		''' Nothing when the parent does not implement IVarLookupParent.
		''' </summary>
		Public Function GetParent() As IVarLookupParent Implements IVarLookupControl.GetParent
			' TryCast yields Nothing both when there is no parent control and when the parent
			' lacks the interface. Unlike ParentForm, this lookup ignores the alternate root.
			Return TryCast(ParentControl, IVarLookupParent)
		End Function
	End Class

End Namespace
