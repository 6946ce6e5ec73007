Imports Elmerio.TD.Runtime.Wpf.Common
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Windows
Imports System.Windows
Imports System.Windows.Controls
Imports System.Runtime.InteropServices

Namespace Windows
   '''<summary>
   ''' List style control.
   '''</summary>
   '''<remarks></remarks>
   Partial Public Class SalListBox
      Inherits Wpf.Emulation.ListBox
      Implements ISalDragDrop, ISalList, IMessageable

#Region " Fields "
      ''' <summary>
      ''' When set, ParentForm delegates to this window instead of calling FindParentForm on the
      ''' control.
      ''' </summary>
      Private m_AltRoot As ISalWindow

    ''' <summary>
    ''' Sets the window a class instance of the program stands for; see ParentForm.
    ''' </summary>
    Protected Sub SetAltRoot(ByVal newRoot As ISalWindow)
        m_AltRoot = newRoot
    End Sub

      ''' <summary>
      ''' These behaviour flags are read by VisWinGetFlags and written by VisWinSetFlags, one bit
      ''' per flag. m_DisplayOnly is also mirrored into Enabled.
      ''' </summary>
      Private m_Required As Boolean
      Private m_NoClear As Boolean
      Private m_NoClearEditFlag As Boolean
      Private m_EnableWhenNotNull As Boolean
      Private m_FitPath As Boolean
      Private m_DisplayOnly As Boolean

#End Region

#Region " Methods "

      ''' <summary>
      ''' Bring a window in front of the other windows.
      ''' </summary>
      Public Function BringWindowToTop() As Boolean Implements ISalWindow.BringWindowToTop
         Try
            Me.BringToFront()
            Return True
         Catch ex As Exception
            SalTrace.WriteLine("SalListBox", "BringWindowToTop", "Exception occured: " + ex.Message, TraceLevel.Error)
         End Try
      End Function

#End Region

#Region " ISalWindow Methods "

      Private Property ISalWindow_Enabled() As Boolean Implements ISalWindow.Enabled
         Get
            Return MyBase.Enabled
         End Get
         Set(ByVal Value As Boolean)
            MyBase.Enabled = Value
         End Set
      End Property

      Private Property ISalWindow_Text() As String Implements ISalWindow.Text
         Get
            Return MyBase.Text
         End Get
         Set(ByVal Value As String)
            MyBase.Text = Value
         End Set
      End Property

      Private Property ISalWindow_Visible() As Boolean Implements ISalWindow.Visible
         Get
            Return MyBase.Visible
         End Get
         Set(ByVal Value As Boolean)
            MyBase.Visible = Value
         End Set
      End Property

      Private Function ISalWindow_Update() As Boolean Implements ISalWindow.Update
         ' This always reports True. There is no Try, so an exception from Update or Invalidate
         ' reaches the caller.
         MyBase.Update()
         Return True
      End Function

      Private Function ISalWindow_Invalidate() As Boolean Implements ISalWindow.Invalidate
         MyBase.Invalidate()
         Return True
      End Function

#End Region

#Region " SAL Runtime Methods "

      ''' <summary>
      ''' Add a context menu event handler to a control or window.
      ''' </summary>
      ''' <param name="menuName">The name of the menu.</param>
      ''' <param name="flags">Flags that indicate where to place the menu.</param>
      ''' <returns>TRUE on success or FALSE on error.</returns>
      Public Function ContextMenuSetPopup(ByVal menuName As SalContextMenu, ByVal flags As Long) As Boolean Implements ISalList.ContextMenuSetPopup
         Try
            ' Any flags value other than 1 attaches menuName as this control's context menu. A
            ' failed cast is caught and returns False.
            If flags <> 1 Then
               MyBase.ContextMenu = CType(menuName, System.Windows.Controls.ContextMenu)
            ElseIf flags = 1 Then
            End If
            Return True
         Catch ex1 As NullReferenceException
            SalTrace.WriteLine("SalListBox", "ContextMenuSetPopup", "NullReferenceException occurred.", TraceLevel.Error)
            Return False
         Catch ex As Exception
            SalTrace.WriteLine("SalListBox", "ContextMenuSetPopup", "Exception occurred: " + ex.Message, TraceLevel.Error)
            Return False
         End Try
      End Function

      ''' <summary>
      ''' Display a Context menu as a Popup for all windows types except Reports.
      ''' </summary>
      ''' <param name="menuName">The name of the menu.</param>
      ''' <param name="flags">Flags that indicate where to place the menu.</param>
      ''' <param name="xPos">The horizontal position for the menu.</param>
      ''' <param name="yPos">The vertical position for the menu.</param>
      ''' <returns>True on success or FALSE on error.</returns>
      Public Function TrackPopupMenu(ByVal menuName As SalContextMenu, _
         ByVal flags As Long, _
         ByVal xPos As Long, _
         ByVal yPos As Long) As Boolean Implements ISalList.TrackPopupMenu
         Try
            Return SalWindows.TrackPopupMenuHelper(Me, menuName, flags, xPos, yPos)
         Catch ex As Exception
            SalTrace.WriteLine("SalListBox", "TrackPopupMenu", "Exception occured: " + ex.Message, TraceLevel.Error)
         End Try
      End Function

      ''' <summary>
      ''' Return the type of control.
      ''' </summary>
      ReadOnly Property ControlType() As Long Implements ISalList.ControlType
         Get
            Return SalWindows.TYPE_ListBox
         End Get
      End Property

#End Region

#Region " ISalParentWindow Methods "
      ''' <summary>
      ''' Return the nearest parent form of a control or window, or return control for a parent form.
      ''' </summary>
      ReadOnly Property ParentForm() As ISalParentWindow Implements ISalWindow.ParentForm
         Get
            ' When an alternative root is set, the parent form is taken from it instead of being
            ' searched for from this control.
            If m_AltRoot Is Nothing Then
               Return SalWindows.FindParentForm(Me)
            Else
               Return m_AltRoot.ParentForm
            End If
         End Get
      End Property
#End Region

#Region " Handling event for SalTimer's OnTick event "

      ' Currently I use an internal message ID for SalTimers.  This may have to be changed 
      ' if there is some way that we can catch the OnTick event that a SalTimer throws.
      ' Handling it this way may impose limitations in that we could possibly have to support 
      ' having more than one window managing a window's message processing (procedure chains,
      '  dialog boxes).
      Friend Sub OnTick(ByVal sender As Object, ByVal e As System.EventArgs) _
         Implements ISalWindow.OnTick
         Try
            ' The same message number 275 is sent for every tick. A SalTimer sender passes its
            ' TimerID as the first parameter so handlers can tell timers apart. Any other sender
            ' passes zero.
            If TypeOf sender Is Elmerio.TD.Runtime.Windows.SalTimer Then
               SalWindows.SendMsg(Me, SalWindows.SAM_Timer, _
                                  CType(sender, Elmerio.TD.Runtime.Windows.SalTimer).TimerID, _
                                  Elmerio.TD.Runtime.SalSystem.SalMsgParam.Zero)
            Else
               SalWindows.SendMsg(Me, SalWindows.SAM_Timer, _
                                  Elmerio.TD.Runtime.SalSystem.SalMsgParam.Zero, _
                                  Elmerio.TD.Runtime.SalSystem.SalMsgParam.Zero)
            End If
         Catch ex As Exception
            SalTrace.WriteLine("SalListBox", "OnTick", ex.Message, TraceLevel.Error)
         End Try
      End Sub

#End Region

#Region "Sets the VisWinstyle for a window."
      ''' <summary>
      ''' This method sets or clears window styles for window controls.
      ''' </summary>
      ''' <param name="styles"></param>
      ''' <param name="state"></param>
      ''' <returns></returns>
      Public Function VisWinSetStyle(ByVal styles As Long, ByVal state As Boolean) As Boolean Implements ISalList.VisWinSetStyle
         Try
            Dim Str As String
            ' Every style value falls into Case Else. A warning is logged, using the style name
            ' from GetVisWinSetStyle when one is returned, and False is returned.
            Select Case styles
               Case Else
                  Str = SalWindows.GetVisWinSetStyle(styles)
                  If Str <> String.Empty Then
                     SalTrace.WriteLine("SalList", "VisWinSetStyle", Str + " window style is not currently implemented.", TraceLevel.Warning)
                  Else
                     SalTrace.WriteLine("SalList", "VisWinSetStyle", "This ES_*/WS_* window style is not currently implemented.", TraceLevel.Warning)
                  End If
                  Return False
            End Select
         Catch ex As Exception
            SalTrace.WriteLine("SalList", "VisWinSetStyle", "Exception occurred: " + ex.Message, TraceLevel.Error)
         End Try
      End Function
#End Region

#Region "Sets the color."

      ''' <summary>
      ''' Set one of the Default Background/Foreground Colors for a type of Control.
      ''' VisDefGet to get the Default Colors for a Control.
      ''' </summary>
      Public Function SalColorSet(ByVal salColorIndex As Long, ByVal salColor As Long) As Boolean Implements ISalList.SalColorSet
         Try
            ' Only index 5 (background) and index 8 (foreground) change a color. Index 100, index
            ' 101 and any other index return False with nothing changed. A caught exception also
            ' yields False.
            Select Case salColorIndex
               Case SalWindows.COLOR_IndexWindow
                  MyBase.BackColor = SalWindows.SalColorToDotNetColor(salColor, salColorIndex)
                  Return True

               Case SalWindows.COLOR_IndexWindowText
                  MyBase.ForeColor = SalWindows.SalColorToDotNetColor(salColor, salColorIndex)
                  Return True

                  ' Not Possible To Set These Properties
               Case SalWindows.COLOR_IndexTransparent, SalWindows.COLOR_IndexCellText
                  Return False

               Case Else
                  Return False
            End Select
         Catch ex As Exception
            SalTrace.WriteLine("SalListBox", "SalColorSet", "Exception occured: " + ex.Message, TraceLevel.Error)
         End Try
      End Function

      ''' <summary>
      ''' Get one of the Default Background/Foreground Colors for a Control
      ''' </summary>
      Public Function SalColorGet(ByVal salColorIndex As Long) As Long Implements ISalList.SalColorGet
         Try
            ' 0 is returned for index 100, index 101, any other index, and after a caught
            ' exception.
            Select Case salColorIndex
               Case SalWindows.COLOR_IndexWindow
                  Return SalWindows.DotNetColorToSalColor(MyBase.BackColor, salColorIndex)

               Case SalWindows.COLOR_IndexWindowText
                  Return SalWindows.DotNetColorToSalColor(MyBase.ForeColor, salColorIndex)

                  ' Not Possible To Get These Properties
               Case SalWindows.COLOR_IndexTransparent, SalWindows.COLOR_IndexCellText
                  Return 0

               Case Else
                  Return 0
            End Select
         Catch ex As Exception
            SalTrace.WriteLine("SalListBox", "SalColorGet", "Exception occured: " + ex.Message, TraceLevel.Error)
         End Try
      End Function

#End Region

#Region " ISalWindow - Sets focus to a window."

      ''' <summary>
      ''' Sets focus to a window.
      ''' </summary>
      ''' <returns></returns>
      Public Function PutFocus() As Boolean Implements ISalWindow.PutFocus
         Try
            ' If the parent form is not a Wpf.Emulation.Form, the cast throws and False is
            ' returned. With no parent form, focus is left alone and True is returned.
            Dim Form As Wpf.Emulation.Form = CType(Me.ParentForm, Wpf.Emulation.Form)
            If Form IsNot Nothing Then
               Form.ActiveControl = Me
            End If
         Catch ex As Exception
            SalTrace.WriteLine("SalListBox", "PutFocus", "Exception occured: " + ex.Message, TraceLevel.Error)
            Return False
         End Try
         Return True
      End Function

#End Region

#Region ".Net CustomControl virtual methods. "

      ''' <summary>
      ''' Get the name of a Sal Window control or window.
      ''' </summary>
      Public Function GetItemName(ByRef strItemName As String) As Boolean Implements ISalWindow.GetItemName
         Try
            ' If an exception is caught, strItemName keeps its previous value and False is
            ' returned.
            strItemName = MyBase.Name
            Return True
         Catch ex As Exception
            SalTrace.WriteLine("SalListBox", "GetItemName", "Exception occured: " + ex.Message, TraceLevel.Error)
         End Try
      End Function

#End Region

#Region "Centers the list box control within the window."

      ''' <summary>
      ''' Centers the list box control within the window.
      ''' </summary>
      ''' <returns>Returns True on successful completion; returns False on failure.</returns>
      Public Function Center() As Boolean Implements ISalList.Center
         Try
            ' The control is centred against the form's InitialWidth and InitialHeight. CInt
            ' rounds halves to even, so a width of 801 with a list width of 200 gives 300.5, which
            ' is stored as 300. A list wider than the form gets a negative Left.
            MyBase.Left = CInt((MyBase.FindForm().InitialWidth - MyBase.Width) / 2)
            MyBase.Top = CInt((MyBase.FindForm().InitialHeight - MyBase.Height) / 2)
            Return True
         Catch ex As Exception
            SalTrace.WriteLine("SalListBox", "Center", "Exception occured: " + ex.Message, TraceLevel.Error)
         End Try
      End Function

#End Region

#Region " Font - Gets the font name, size, and enhancement flags of a window. "

      ''' <summary>
      ''' Gets the font name, size, and enhancement flags of a window.
      ''' </summary>
      ''' <param name="FontName">The name is returned; unchanged if there is an error.</param>
      ''' <param name="Size">The size is returned; unchanged if there is an error.</param>
      ''' <param name="EnhancementFlags">The font enhancement flags are returned; unchanged if there is an error.</param>
      ''' <returns>Returns True on successful completion; returns False and sets the Elmerio CA Visual SAL Interface error if FontGet fails.</returns>
      Public Function FontGet( _
      ByRef FontName As String, _
      ByRef [Size] As Elmerio.TD.Runtime.SalSystem.SalLong, _
      ByRef EnhancementFlags As Elmerio.TD.Runtime.SalSystem.SalLong) As Boolean Implements _
         Elmerio.TD.Runtime.Windows.ISalWindow.FontGet
         Try
            ' Name, size and flags are assigned in that order. An exception after the first
            ' assignment leaves the earlier outputs changed and returns False, the Boolean
            ' default. CType to Long rounds a fractional size to a whole number.
            FontName = Font.Name
            [Size].Value = CType(MyBase.Font.Size, Long)
            EnhancementFlags.Value = SalWindows.FontGet(Font.Bold, _
                                                        Font.Italic, _
                                                        Font.Strikeout, _
                                                        Font.Underline)
            Return True
         Catch ex As Exception
            SalTrace.WriteLine("SalListBox", "FontGet", "Exception occured: " + ex.Message, TraceLevel.Error)
         End Try
      End Function

      ''' <summary>
      ''' Gets the font name, size, and enhancement flags of a window.
      ''' </summary>
      ''' <param name="FontName">The name is returned; unchanged if there is an error.</param>
      ''' <param name="Size">The size is returned; unchanged if there is an error.</param>
      ''' <param name="EnhancementFlags">The font enhancement flags are returned; unchanged if there is an error.</param>
      ''' <returns>Returns True on successful completion; returns False and sets the Elmerio CA Visual SAL Interface error if FontGet fails.</returns>
      Public Function FontGet( _
         ByRef FontName As String, _
         ByRef [Size] As Elmerio.TD.Runtime.SalSystem.SalDecimal, _
         ByRef EnhancementFlags As Elmerio.TD.Runtime.SalSystem.SalLong) As Boolean _
         Implements ISalWindow.FontGet
         Try
            Dim Size_long As SalLong = [Size].ToSalLong()
            ' Each SalDecimal overload converts its arguments to SalLong, calls the SalLong
            ' overload and converts the results back. This makes the SalLong overload the only one
            ' that reads the font.
            Dim Result As Boolean = FontGet(FontName, Size_long, EnhancementFlags)
            [Size] = Size_long.ToSalDecimal
            Return Result
         Catch ex As Exception
            SalTrace.WriteLine("SalListBox", "FontGet", "Exception occured: " + ex.Message, TraceLevel.Error)
         End Try
      End Function

      ''' <summary>
      ''' Gets the font name, size, and enhancement flags of a window.
      ''' </summary>
      ''' <param name="FontName">The name is returned; unchanged if there is an error.</param>
      ''' <param name="Size">The size is returned; unchanged if there is an error.</param>
      ''' <param name="EnhancementFlags">The font enhancement flags are returned; unchanged if there is an error.</param>
      ''' <returns>Returns True on successful completion; returns False and sets the Elmerio CA Visual SAL Interface error if FontGet fails.</returns>
      Public Function FontGet( _
         ByRef FontName As String, _
         ByRef [Size] As Elmerio.TD.Runtime.SalSystem.SalLong, _
         ByRef EnhancementFlags As Elmerio.TD.Runtime.SalSystem.SalDecimal) As Boolean _
         Implements ISalWindow.FontGet
         Try
            Dim EnhancementFlags_long As SalLong = EnhancementFlags.ToSalLong()
            ' The same pattern applies, converting only the flags parameter.
            Dim Result As Boolean = FontGet(FontName, Size, EnhancementFlags_long)
            EnhancementFlags = EnhancementFlags_long.ToSalDecimal
            Return Result
         Catch ex As Exception
            SalTrace.WriteLine("SalListBox", "FontGet", "Exception occured: " + ex.Message, TraceLevel.Error)
         End Try
      End Function

      ''' <summary>
      ''' Gets the font name, size, and enhancement flags of a window.
      ''' </summary>
      ''' <param name="FontName">The name is returned; unchanged if there is an error.</param>
      ''' <param name="Size">The size is returned; unchanged if there is an error.</param>
      ''' <param name="EnhancementFlags">The font enhancement flags are returned; unchanged if there is an error.</param>
      ''' <returns>Returns True on successful completion; returns False and sets the Elmerio CA Visual SAL Interface error if FontGet fails.</returns>
      Public Function FontGet( _
         ByRef FontName As String, _
         ByRef [Size] As Elmerio.TD.Runtime.SalSystem.SalDecimal, _
         ByRef EnhancementFlags As Elmerio.TD.Runtime.SalSystem.SalDecimal) As Boolean _
         Implements ISalWindow.FontGet
         Try
            Dim Size_long As SalLong = [Size].ToSalLong()
            Dim EnhancementFlags_long As SalLong = EnhancementFlags.ToSalLong()
            Dim Result As Boolean = FontGet(FontName, Size_long, EnhancementFlags_long)
            [Size] = Size_long.ToSalDecimal
            EnhancementFlags = EnhancementFlags_long.ToSalDecimal
            Return Result
         Catch ex As Exception
            SalTrace.WriteLine("SalListBox", "FontGet", "Exception occured: " + ex.Message, TraceLevel.Error)
         End Try
      End Function

      ''' <summary>
      ''' Sets the font name, size, and enhancement flags of a Sal control or window.
      ''' </summary>
      Public Function FontSet( _
      ByVal FontName As String, _
      ByVal [Size] As Long, _
      ByVal EnhancementFlags As Long) As Boolean Implements _
         Elmerio.TD.Runtime.Windows.ISalWindow.FontSet
         Try
            MyBase.Font = SalWindows.FontSet(FontName, [Size], EnhancementFlags)
            ' Success here means the control holds a font after the assignment.
            Return Font IsNot Nothing
         Catch ex As Exception
            SalTrace.WriteLine("SalListBox", "FontSet", "Exception occured: " + ex.Message, TraceLevel.Error)
         End Try
      End Function

#End Region

#Region " Gets the location of a window relative to the containing window. "

      ''' <summary>
      ''' Gets the location of a window relative to the containing window.
      ''' </summary>
      ''' <param name="X">The X-axis of the window.</param>
      ''' <param name="Y">The Y-axis of the window.</param>
      ''' <returns>Returns True on successful completion; returns False and sets the Elmerio CA Visual SAL Interface error if GetLocation fails.</returns>
      Public Function GetLocation( _
      ByRef X As Elmerio.TD.Runtime.SalSystem.SalDecimal, _
      ByRef Y As Elmerio.TD.Runtime.SalSystem.SalDecimal) As Boolean Implements _
         Elmerio.TD.Runtime.Windows.ISalWindow.GetLocation
         Try
            ' Left and Top are in pixels. X is converted with the horizontal flag (False) and Y
            ' with the vertical one (True), so each axis uses its own conversion.
            X.Value = SalWindows.PixelsToFormUnits(CType(MyBase.Left, Long), False, Me)
            Y.Value = SalWindows.PixelsToFormUnits(CType(MyBase.Top, Long), True, Me)
            Return True
         Catch ex As Exception
            SalTrace.WriteLine("SalListBox", "GetLocation", "Exception occured: " + ex.Message, TraceLevel.Error)
         End Try
      End Function

#End Region

#Region " ISalWindow - Retrieve a handle to a specific window."

      ''' <summary>
      ''' Retrieve a handle to a specific window.
      ''' </summary>
      ''' <param name="lngTypeMask"></param>
      ''' <returns></returns>
      Public Function GetNextChild(ByVal lngTypeMask As Long) As ISalWindow Implements ISalWindow.GetNextChild
         Try
            ' The form is cast before the tab page check. A form that does not implement
            ' ISalParentWindow throws here and Nothing is returned, even when the parent is a tab
            ' page.
            Dim f As ISalParentWindow = CType(MyBase.FindForm(), ISalParentWindow)
            ' Inside a SalTabPage the tab page's GetNextChildHelper is used; otherwise the form's
            ' is used.
            If TypeOf (ParentControl) Is SalTabPage Then
               Dim tp As SalTabPage = CType(ParentControl, SalTabPage)
               Return tp.GetNextChildHelper(Me, lngTypeMask)
            Else
               Return f.GetNextChildHelper(Me, lngTypeMask)
            End If
         Catch ex As Exception
            SalTrace.WriteLine("SalListBox", "GetNextChild", "Exception occured: " + ex.Message, TraceLevel.Error)
            Return Nothing
         End Try
      End Function

#End Region

#Region "ISalWindow - Retrieves the size of a window."
      ''' <summary>
      ''' Retrieves the size of a window.
      ''' </summary>
      ''' <param name="Width">The width of the window.</param>
      ''' <param name="Height">The height of the window.</param>
      ''' <returns>Returns True on successful completion; returns False and sets the Elmerio CA Visual SAL Interface error if GetSize fails.</returns>
      Public Function GetSize(ByRef Width As Elmerio.TD.Runtime.SalSystem.SalDecimal, ByRef Height As Elmerio.TD.Runtime.SalSystem.SalDecimal) As Boolean Implements Elmerio.TD.Runtime.Windows.ISalWindow.GetSize
         Try
            ' The size is read through Utils.GetWidth and Utils.GetHeight and then converted per
            ' axis, with False for width and True for height.
            Width.Value = SalWindows.PixelsToFormUnits(CLng(Wpf.Emulation.Utils.GetWidth(Me)), False, Me)
            Height.Value = SalWindows.PixelsToFormUnits(CLng(Wpf.Emulation.Utils.GetHeight(Me)), True, Me)
            Return True
         Catch ex As Exception
            SalTrace.WriteLine("SalListBox", "GetSize", "Exception occured: " + ex.Message, TraceLevel.Error)
         End Try
      End Function

#End Region

#Region "ISalWindow - Retrieves the visibility state for a window." '  also category Visibility
      ''' <summary>
      ''' Retrieves the visibility state for a window.
      ''' </summary>
      ''' <returns>Returns the current state when value from SalState if the window is disabled, hidden, or enabled; otherwise, sets the Elmerio CA Visual SAL Interface error and returns SAM_Error.</returns>
      Public Function GetState() As Long Implements ISalWindow.GetState
         Try
            ' Only visibility is checked: 5 is returned when visible and 2 when hidden, regardless
            ' of Enabled.
            If MyBase.Visible Then    ' Window is visible.
               Return 5
            Else
               Return 2
            End If
         Catch ex As Exception
            SalTrace.WriteLine("SalListBox", "GetState", "Exception occured: " + ex.Message, TraceLevel.Error)
         End Try
      End Function

#End Region

#Region "ISalWindow - Retrieves the character string of a window's object's text property (.Text)."

      ''' <summary>
      ''' Retrieves the character string of a window's object's text property (.Text).
      ''' </summary>
      ''' <param name="strText">A character string buffer to receive the window’s object's text property (.Text).</param>
      ''' <param name="Length">The maximum size of the string buffer to receive the window's object's text property (.Text).</param>
      ''' <returns>Returns the number of characters copied to the string buffer on successful completion; returns 0 and sets the Elmerio CA Visual SAL Interface error if GetText fails.</returns>
      Public Function GetText(ByRef strText As String, ByVal Length As Long) As Long Implements ISalWindow.GetText
         Try
            ' A zero or negative Length yields an empty string and returns 0. Otherwise the text
            ' is cut to Length characters, so Length 5 on "Orders" gives "Order" and returns 5. A
            ' Length longer than the text returns the whole text. A Length above Integer.MaxValue
            ' throws an OverflowException, which is caught, and 0 is returned.
            If Length > 0 Then
               strText = Microsoft.VisualBasic.Left(MyBase.Text, CType(Length, Integer))
            Else
               strText = String.Empty
            End If
            Return strText.Length
         Catch ex As Exception
            SalTrace.WriteLine("SalListBox", "GetText", "Exception occured: " + ex.Message, TraceLevel.Error)
         End Try
      End Function

#End Region

#Region "ISalWindow - Move an object relative to its existing position"
      ''' <summary>
      ''' Move a window relative to its current position.
      ''' </summary>
      ''' <param name="X">The horizontal amount in form units that the window will be moved on the screen or in its parent window's client area. A positive value indicates movement to the right; a negative value indicates movement to the left.</param>
      ''' <param name="Y">The vertical amount in form units that the window will be moved on the screen or in its parent window's client area. A positive value indicates movement down; a negative value indicates movement up.</param>
      ''' <returns>True on successful completion; False and sets the Elmerio CA Visual SAL Interface error if MoveObject.</returns>
      Public Function MoveObject(ByVal X As Decimal, ByVal Y As Decimal) As Boolean Implements ISalWindow.MoveObject
         Try
            Dim NumPixelsX As Integer
            Dim NumPixelsY As Integer
            NumPixelsX = CType(SalWindows.FormUnitsToPixels(X, False, Me), Integer)
            NumPixelsY = CType(SalWindows.FormUnitsToPixels(Y, True, Me), Integer)
            ' The pixel amounts are added to the current position, so any toolbar offset applied
            ' earlier by SetLocation is kept.
            MyBase.Left += NumPixelsX
            MyBase.Top += NumPixelsY
            Return True
         Catch ex As Exception
            SalTrace.WriteLine("SalListBox", "MoveObject", "Exception occured: " + ex.Message, TraceLevel.Error)
         End Try
      End Function

#End Region

#Region "ISalWindow - Set the location of a window relative to the containing window."
      Public Overloads Function SetLocation(ByVal X As Decimal, ByVal Y As Decimal) As Boolean Implements ISalWindow.SetLocation
         Try
            MyBase.Left = CType(SalWindows.FormUnitsToPixels(X, False, Me), Integer)
            MyBase.Top = CType(SalWindows.FormUnitsToPixels(Y, True, Me), Integer)
            ' The converted position is pushed past the first SalToolbar found among the parent's
            ' controls. A toolbar docked at the top adds its height to Top, and one docked at the
            ' left adds its width to Left. For example, Y converting to 20 px with a 28 px top
            ' toolbar gives Top 48.
            If ParentControl IsNot Nothing Then
               For Each Control As IControl In ParentControl.Controls
                  If TypeOf Control Is SalToolbar Then
                     If CType(Control, SalToolbar).Dock = DockStyle.Top Then
                        MyBase.Top += Control.Height
                     ElseIf CType(Control, SalToolbar).Dock = DockStyle.Left Then
                        MyBase.Left += Control.Width
                     End If
                     ' Only the first SalToolbar is considered. If it is docked any other way, no
                     ' offset is applied and the search still stops.
                     Exit For
                  End If
               Next
            End If
            Return True
         Catch ex As Exception
            SalTrace.WriteLine("SalListBox", "SetLocation", ex.Message, TraceLevel.Error)
            Return False
         End Try
      End Function
#End Region

#Region "ISalWindow - Set the size of the object."
      ''' <summary>
      ''' Set the size of the object.
      ''' </summary>
      ''' <param name="Width">Specifies the height of the object unless the object is a combo box. If the object is a checkbox, WinSetSize adjusts the boundaries of the checkbox component and its text according to the font properties at run time.</param>
      ''' <param name="Height">Specifies the height of the object unless the object is a combo box. If the object is a checkbox, WinSetSize adjusts the boundaries of the checkbox component and its text according to the font properties at run time.</param>
      ''' <returns>Returns True on successful completion; returns False and sets the Elmerio CA Visual SAL Interface error if SetSize fails.</returns>
      Public Function SetSize(ByVal Width As Decimal, ByVal Height As Decimal) As Boolean Implements ISalWindow.SetSize
         Try
            ' Width is converted with the horizontal flag and Height with the vertical one. The
            ' Long pixel count must fit in an Integer, or the conversion throws and False is
            ' returned.
            MyBase.Width = CType(SalWindows.FormUnitsToPixels(Width, False, Me), Integer)
            MyBase.Height = CType(SalWindows.FormUnitsToPixels(Height, True, Me), Integer)
            Return True
         Catch ex As Exception
            SalTrace.WriteLine("SalListBox", "SetSize", "Exception occured: " + ex.Message, TraceLevel.Error)
         End Try
      End Function
#End Region

#Region " ISalWindow Administration and Dialog Editor Properties "
      ''' <summary>
      ''' Return the window's text.
      ''' </summary>
      ''' <returns></returns>
      ''' <remarks>Implemented for compatibility with SqlWindows functionality.</remarks>
      Public Function VisWinGetText() As String Implements ISalList.VisWinGetText
         Try
            Return MyBase.Text
         Catch ex As Exception
            SalTrace.WriteLine("SalListBox", "VisWinGetText", "Exception occured: " + ex.Message, TraceLevel.Error)
            Return ""
         End Try
      End Function

      Public Function VisWinGetFlags() As Long Implements ISalList.VisWinGetFlags
         ' Each stored flag adds one bit, so the result is their Or. With Required and DisplayOnly
         ' set this gives 1 Or 16 = 17, and adding EnableWhenNotNull gives 65553.
         VisWinGetFlags = 0
         If m_Required Then
            VisWinGetFlags = SalWindows.WF_Required
         End If

         If m_NoClear Then
            VisWinGetFlags = VisWinGetFlags Or SalWindows.WF_NoClear
         End If

         If m_NoClearEditFlag Then
            VisWinGetFlags = VisWinGetFlags Or SalWindows.WF_NoClearEditFlag
         End If

         If m_EnableWhenNotNull Then
            VisWinGetFlags = VisWinGetFlags Or SalWindows.WF_EnableWhenNotNull
         End If

         If m_FitPath Then
            VisWinGetFlags = VisWinGetFlags Or SalWindows.WF_FitPath
         End If

         If m_DisplayOnly Then
            VisWinGetFlags = VisWinGetFlags Or SalWindows.WF_DisplayOnly
         End If
      End Function

      Public Function VisWinSetFlags(ByVal WinFlags As Long, ByVal bState As Boolean) As Boolean Implements ISalList.VisWinSetFlags
         Try
            ' WinFlags is matched as one exact value, not as a bit mask. A combination such as 3
            ' (1 Or 2) matches no case, changes no flag and still returns True, so each flag needs
            ' its own call.
            Select Case WinFlags
               Case SalWindows.WF_Required
                  If bState Then
                     m_Required = True
                  Else
                     m_Required = False
                  End If

               Case SalWindows.WF_NoClear
                  If bState Then
                     m_NoClear = True
                  Else
                     m_NoClear = False
                  End If

               Case SalWindows.WF_NoClearEditFlag
                  If bState Then
                     m_NoClearEditFlag = True
                  Else
                     m_NoClearEditFlag = False
                  End If

               Case SalWindows.WF_EnableWhenNotNull
                  If bState Then
                     m_EnableWhenNotNull = True
                  Else
                     m_EnableWhenNotNull = False
                  End If

               Case SalWindows.WF_FitPath
                  If bState Then
                     m_FitPath = True
                  Else
                     m_FitPath = False
                  End If

               Case SalWindows.WF_DisplayOnly
                  If bState Then
                     ' Display-only is mirrored into Enabled. Setting flag 16 disables the
                     ' control, and clearing it enables the control again, even if it had been
                     ' disabled for another reason before.
                     m_DisplayOnly = True
                     Enabled = False
                  Else
                     m_DisplayOnly = False
                     Enabled = True
                  End If
            End Select
            Return True
         Catch ex As Exception
            SalTrace.WriteLine("SalListBox", "VisWinSetFlags", "Exception occured: " + ex.Message, TraceLevel.Error)
         End Try
      End Function
#End Region

#Region " ISalWindow - Return the number of pixels for a form units given."

      ''' <summary>
      ''' Returns the number of pixels for a form units given.
      ''' </summary>
      ''' <param name="FormUnits">Specifies the number of pixels for a form units given.</param>
      ''' <param name="bVertical">Specifies wtherher the Vertical axis is used.</param>
      ''' <returns>Returns the number of pixels; returns 0 and sets the Elmerio CA Visual SAL Interface error if FormUnitsToPixels fails.</returns>
      Public Function FormUnitsToPixels(ByVal FormUnits As Decimal, ByVal bVertical As Boolean) As Long Implements Elmerio.TD.Runtime.Windows.ISalWindow.FormUnitsToPixels
         Try
            ' If an exception is caught, 0 is returned, the Long default.
            Return SalWindows.FormUnitsToPixels(FormUnits, bVertical, Me)
         Catch ex As Exception
            SalTrace.WriteLine("SalListBox", "FormUnitsToPixels", "Exception occured: " + ex.Message, TraceLevel.Error)
         End Try
      End Function

      ''' <summary>
      ''' Returns the number of form units for a given number of pixels
      ''' </summary>
      ''' <param name="NumPixels">Specifies the number of Form Units for a number of pixels given.</param>
      ''' <param name="bVertical">Specifies wtherher the Vertical axis is used.</param>
      ''' <returns>Returns the number of Form Units for a given number of pixels.</returns>
      Public Function PixelsToFormUnits(ByVal NumPixels As Long, ByVal bVertical As Boolean) As Decimal Implements Elmerio.TD.Runtime.Windows.ISalWindow.PixelsToFormUnits
         Try
            Return SalWindows.PixelsToFormUnits(NumPixels, bVertical, Me)
         Catch ex As Exception
            SalTrace.WriteLine("SalListBox", "PixelsToFormUnits", "Exception occured: " + ex.Message, TraceLevel.Error)
         End Try
      End Function

#End Region

#Region "ISalWindow - Call Microsoft Windows to get window text for a field"
      ''' <summary>
      ''' Get the status bar text for a form.
      ''' </summary>
      ''' <param name="Text">Unit actually supports getting the text of a MDI frame's status line (if it has one) or it's title bar if it does not.  In .NET we will just get the text property of the currently active Sal Form.</param>
      ''' <param name="MaxLen">The maximum length of the text buffer.</param>
      ''' <returns>In Elmerio a positive number or zero indicates the number of characters copied to the text buffer.  If an error then -1 and sets the Elmerio CA Visual SAL Interface error.  In .NET we will just return the length of the string assigned to the Text variable.</returns>
      Public Function StatusGetText(ByRef Text As String, ByVal MaxLen As Long) As Long Implements ISalList.StatusGetText
         Dim i As Integer
         Dim Result As Long = 0
         Dim Form As Wpf.Emulation.Form = SalManagedForm.GetParentForm(Me)
         Try
            ' The form is fetched outside the Try, so an exception from GetParentForm reaches the
            ' caller. A Nothing form fails inside the loop instead, and 0 is returned.
            For i = 0 To Form.Controls.Count - 1
               ' The match is on the exact type name "StatusBar", so a derived class with another
               ' name is not found. Only the first match is used. Without a status bar, Text is
               ' left unchanged and 0 is returned. A negative MaxLen makes Left throw an
               ' ArgumentException, which is caught, and 0 is returned.
               If TypeName(Form.Controls.Item(i)) = "StatusBar" Then
                  Text = Microsoft.VisualBasic.Left(Form.Controls.Item(i).Text, CInt(MaxLen))
                  Result = Text.Length
                  Exit For
               End If
            Next
            Return Result
         Catch ex As Exception
            SalTrace.WriteLine("SalListBox", "StatusGetText", "Exception occured: " + ex.Message, TraceLevel.Error)
         End Try
      End Function

      ''' <summary>
      ''' Set the status bar text for a form.
      ''' </summary>
      ''' <param name="Text">Unit only changes the text of a MDI frame's status line (if it has one).  In .NET we will just change the text property of the currently active Sal Form.</param>
      ''' <returns>True on successful completion; False and sets the Elmerio CA Visual SAL Interface error failed.</returns>
      Public Function StatusSetText(ByVal Text As String) As Boolean Implements ISalList.StatusSetText
         Dim i As Integer
         Dim Result As Boolean = False
         Dim Form As Wpf.Emulation.Form = SalManagedForm.GetParentForm(Me)
         Try
            For i = 0 To Form.Controls.Count - 1
               ' Only the first control whose type name is exactly "StatusBar" is updated. If
               ' there is none, nothing changes and False is returned.
               If TypeName(Form.Controls.Item(i)) = "StatusBar" Then
                  Form.Controls.Item(i).Text = Text
                  Result = True
                  Exit For
               End If
            Next
            Return Result
         Catch ex As Exception
            SalTrace.WriteLine("SalListBox", "StatusSetText", "Exception occured: " + ex.Message, TraceLevel.Error)
         End Try
      End Function

#End Region

      ''' <summary>
      ''' Get a custom property from a SBR window.
      ''' </summary>
      ''' <param name="Name">Property name.</param>
      ''' <param name="Value">Property value.</param>
      ''' <returns>False if no stored values exists by the name specified.</returns>
      Public Function WindowGetProperty(ByVal Name As String, ByRef Value As String) As Boolean Implements ISalWindow.WindowGetProperty
         Return SalWindows.GetSalProperty(m_SalProperties, Name, Value)
      End Function

      ''' <summary>
      ''' Only a System.Windows.Input.Cursor or a byte array is passed on to the typed overload.
      ''' Nothing or any other object changes nothing and returns False, the Boolean default.
      ''' </summary>
      Public Function CursorSet(ByVal curResource As Object, ByVal lngType As Long) As Boolean Implements ISalWindow.CursorSet
         If curResource Is Nothing Then
            ' Do nothing.

         ElseIf TypeOf curResource Is System.Windows.Input.Cursor Then
            Return CursorSet(CType(curResource, System.Windows.Input.Cursor), lngType)
         ElseIf TypeOf curResource Is Byte() Then
            Return CursorSet(CType(curResource, Byte()), lngType)
         Else
            ' Do nothing.
         End If
      End Function

   End Class

End Namespace
