' Implements the window-level operations of a combo box control: colors, fonts, focus, position
' and size, visibility state, text, behavior flags, status-bar text, named properties, cursors and
' clearing the field. Most methods wrap their work in Try/Catch, log failures through SalTrace and
' return False, Nothing, an empty string or the default value of the return type. Positions and
' sizes are converted between form units and pixels by SalWindows, with a flag that selects the
' vertical or horizontal axis. VisWinSetFlags writes the flag fields and VisWinGetFlags reads
' them. The CursorSet overloads, CursorSetFile and CursorClear share the three cursor fields.
#Region "Imports directives"
Imports System
Imports System.IO
Imports System.Drawing
Imports System.Windows.Input
Imports System.Windows.Threading
Imports System.Windows.Controls

Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Database
#End Region

Namespace Windows

Partial Public Class SalComboBox
  Inherits Elmerio.TD.Runtime.Wpf.Emulation.ComboBox
  Implements ISalList, ISalField, IMessageable, IVarLookupFieldString, ISalDragDrop

#Region "Fields"
  ''' <summary>
  ''' Each of these six flags is changed on its own by VisWinSetFlags and combined into one bit mask
  ''' by VisWinGetFlags.
  ''' </summary>
  Private m_Required As Boolean
  Private m_NoClear As Boolean
  Private m_NoClearEditFlag As Boolean
  Private m_EnableWhenNotNull As Boolean
  Private m_FitPath As Boolean
  Private m_DisplayOnly As Boolean
  ''' <summary>
  ''' Named window properties that WindowGetProperty reads through SalWindows.GetSalProperty.
  ''' </summary>
  Private m_SalProperties As SalPropertyCollection
  ''' <summary>
  ''' Cursors kept per cursor type. Only the normal cursor is also applied to the control; the drag
  ''' and no-drag cursors are only stored here.
  ''' </summary>
  Private m_NormalCursor As Cursor
  Private m_DragCursor As Cursor
  Private m_NoDragCursor As Cursor
#End Region

#Region "SalWindow"
  ''' <summary>
  ''' Only the background and text color indexes change the control. The transparent and cell-text
  ''' indexes, and any other index, return False without changing anything. An exception also
  ''' returns False, because that is the Boolean default.
  ''' </summary>
  Public Function SalColorSet(ByVal salColorIndex As Long, ByVal salColor As Long) As Boolean Implements ISalWindow.SalColorSet
    Try
      Select Case salColorIndex
        Case SalWindows.COLOR_IndexWindow  ' WIN_COLOR_BKGND
          Me.BackColor = SalWindows.SalColorToDotNetColor(salColor, salColorIndex)
          Return True
        Case SalWindows.COLOR_IndexWindowText  ' WIN_COLOR_FCGND
          Me.ForeColor = SalWindows.SalColorToDotNetColor(salColor, salColorIndex)
          Return True
        Case SalWindows.COLOR_IndexTransparent  ' WIN_COLOR_FRAME
          Return False
        Case SalWindows.COLOR_IndexCellText ' WIN_COLOR_3DDKSHADOW
          Return False
      End Select
      Return False
    Catch e As Exception
      SalTrace.WriteLine("SalComboBox", "SalColorSet", "Exception occured: " + e.Message, TraceLevel.Error)
    End Try
  End Function

  ''' <summary>
  ''' Mirrors SalColorSet: unsupported indexes return 0, and so does an exception, as the Long
  ''' default.
  ''' </summary>
  Public Function SalColorGet(ByVal salColorIndex As Long) As Long Implements ISalWindow.SalColorGet
    Try
      Select Case salColorIndex
        Case SalWindows.COLOR_IndexWindow  ' WIN_COLOR_BKGND
          Return SalWindows.DotNetColorToSalColor(Me.BackColor, salColorIndex)
        Case SalWindows.COLOR_IndexWindowText  ' WIN_COLOR_FCGND
          Return SalWindows.DotNetColorToSalColor(Me.ForeColor, salColorIndex)
        Case SalWindows.COLOR_IndexTransparent  ' WIN_COLOR_FRAME
          Return 0
        Case SalWindows.COLOR_IndexCellText ' WIN_COLOR_3DDKSHADOW
          Return 0
      End Select
      Return 0
    Catch e As Exception
      SalTrace.WriteLine("SalComboBox", "SalColorGet", "Exception occured: " + e.Message, TraceLevel.Error)
    End Try
  End Function

  Public Function PutFocus() As Boolean Implements ISalWindow.PutFocus
    Try
      ' If ParentForm is Nothing, the method returns True without moving focus. A parent that is
      ' not a SalManagedForm makes CType throw, so the method returns False.
      Dim f As SalManagedForm = CType(Me.ParentForm, SalManagedForm)
      If Not f Is Nothing Then
        f.ActiveControl = Me
      End If
      Return True
    Catch e As Exception
      SalTrace.WriteLine("SalComboBox", "PutFocus", "Exception occured: " + e.Message, TraceLevel.Error)
      Return False
    End Try
  End Function

  Public Function GetItemName(ByRef strItemName As String) As Boolean Implements ISalWindow.GetItemName
    Try
      strItemName = Me.Name
      Return True
    Catch e As Exception
      SalTrace.WriteLine("SalComboBox", "GetItemName", "Exception occured: " + e.Message, TraceLevel.Error)
      Return False
    End Try
  End Function

  Public Function [Center]() As Boolean Implements ISalWindow.Center
    Try
      ' Centers on the form's InitialWidth and InitialHeight, not its current size. For example,
      ' InitialWidth 401 and Width 120 give 281 / 2 = 140.5, which CInt rounds to the even value
      ' 140.
      MyBase.Left = CInt((Me.FindForm.InitialWidth - MyBase.Width) / 2)
      MyBase.Top = CInt((Me.FindForm.InitialHeight - MyBase.Height) / 2)
      Return True
    Catch e As Exception
      SalTrace.WriteLine("SalComboBox", "Center", "Exception occured: " + e.Message, TraceLevel.Error)
      Return False
    End Try
  End Function

  Public Overloads Function FontGet(ByRef FontName As String, ByRef Size As SalLong, ByRef EnhancementFlags As SalLong) As Boolean Implements ISalWindow.FontGet
    Try
      FontName = Me.Font.Name
      ' Font.Size is fractional and CLng rounds half to even, so 9.5 becomes 10 and 8.5 becomes 8.
      Size.Value = CLng(Me.Font.Size)
      ' SalWindows.FontGet packs the four style Booleans into one enhancement-flag value.
      EnhancementFlags.Value = SalWindows.FontGet(Me.Font.Bold, Me.Font.Italic, Me.Font.Strikeout, Me.Font.Underline)
      Return True
    Catch e As Exception
      SalTrace.WriteLine("SalComboBox", "FontGet", "Exception occured: " + e.Message, TraceLevel.Error)
      Return False
    End Try
  End Function

  Public Overloads Function FontGet(ByRef FontName As String, ByRef Size As SalDecimal, ByRef EnhancementFlags As SalLong) As Boolean Implements ISalWindow.FontGet
    Try
      ' The Decimal overloads convert to SalLong, call the SalLong overload and write the result
      ' back. A Decimal size therefore comes back as a whole number, and whatever it held before
      ' the call is replaced.
      Dim LongSize As SalLong = Size.ToSalLong()
      Dim bRetVal As Boolean = FontGet(FontName, LongSize, EnhancementFlags)
      Size = LongSize.ToSalDecimal()
      Return bRetVal
    Catch e As Exception
      SalTrace.WriteLine("SalComboBox", "FontGet", "Exception occured: " + e.Message, TraceLevel.Error)
      Return False
    End Try
  End Function

  Public Overloads Function FontGet(ByRef FontName As String, ByRef Size As SalLong, ByRef EnhancementFlags As SalDecimal) As Boolean Implements ISalWindow.FontGet
    Try
      ' Same conversion round trip as the overload above, applied to the enhancement flags instead
      ' of the size.
      Dim LongEnhancementFlags As SalLong = EnhancementFlags.ToSalLong()
      Dim bRetVal As Boolean = FontGet(FontName, Size, LongEnhancementFlags)
      EnhancementFlags = LongEnhancementFlags.ToSalDecimal()
      Return bRetVal
    Catch e As Exception
      SalTrace.WriteLine("SalComboBox", "FontGet", "Exception occured: " + e.Message, TraceLevel.Error)
      Return False
    End Try
  End Function

  Public Overloads Function FontGet(ByRef FontName As String, ByRef Size As SalDecimal, ByRef EnhancementFlags As SalDecimal) As Boolean Implements ISalWindow.FontGet
    Try
      ' Both Decimal arguments are converted, and both are written back only after the SalLong
      ' overload returns.
      Dim LongSize As SalLong = Size.ToSalLong()
      Dim LongEnhancementFlags As SalLong = EnhancementFlags.ToSalLong()
      Dim bRetVal As Boolean = FontGet(FontName, LongSize, LongEnhancementFlags)
      Size = LongSize.ToSalDecimal()
      EnhancementFlags = LongEnhancementFlags.ToSalDecimal()
      Return bRetVal
    Catch e As Exception
      SalTrace.WriteLine("SalComboBox", "FontGet", "Exception occured: " + e.Message, TraceLevel.Error)
      Return False
    End Try
  End Function

  Public Function FontSet(ByVal FontName As String, ByVal Size As Long, ByVal EnhancementFlags As Long) As Boolean Implements ISalWindow.FontSet
    Try
      ' The result reports whether SalWindows.FontSet produced a font that is now assigned to the
      ' control.
      Me.Font = SalWindows.FontSet(FontName, Size, EnhancementFlags)
      Return Me.Font IsNot Nothing
    Catch e As Exception
      SalTrace.WriteLine("SalComboBox", "FontSet", "Exception occured: " + e.Message, TraceLevel.Error)
      Return False
    End Try
  End Function

  Public Function GetLocation(ByRef X As SalDecimal, ByRef Y As SalDecimal) As Boolean Implements ISalWindow.GetLocation
    Try
      ' Returns Left and Top converted to form units, relative to the control's parent.
      X.Value = SalWindows.PixelsToFormUnits(CLng(MyBase.Left), False, Me)
      Y.Value = SalWindows.PixelsToFormUnits(CLng(MyBase.Top), True, Me)
      Return True
    Catch e As Exception
      SalTrace.WriteLine("SalComboBox", "GetLocation", "Exception occured: " + e.Message, TraceLevel.Error)
      Return False
    End Try
  End Function

  Public Function GetNextChild(ByVal lngTypeMask As Long) As ISalWindow Implements ISalWindow.GetNextChild
    Try
      ' A control placed directly on a SalTabPage asks the tab page for its next sibling; any
      ' other control asks the form. Any exception returns Nothing.
      Dim container As ISalParentWindow = CType(Me.FindForm, ISalParentWindow)
      If TypeOf Me.ParentControl Is SalTabPage Then
        Dim tabPage As SalTabPage = CType(Me.ParentControl, SalTabPage)
        Return tabPage.GetNextChildHelper(Me, lngTypeMask)
      Else
        Return container.GetNextChildHelper(Me, lngTypeMask)
      End If
    Catch e As Exception
      SalTrace.WriteLine("SalComboBox", "GetNextChild", "Exception occured: " + e.Message, TraceLevel.Error)
      Return Nothing
    End Try
  End Function

  Public Function GetSize(ByRef Width As SalDecimal, ByRef Height As SalDecimal) As Boolean Implements ISalWindow.GetSize
    Try
      Dim dblActualWidth As Double
      Dim dblActualHeight As Double

      ' ActualWidth and ActualHeight are used only after the control is loaded. Before that, the
      ' desired size is measured once if it is still empty and then used instead.
      If Me.IsLoaded = True Then
        dblActualWidth = Me.ActualWidth
        dblActualHeight = Me.ActualHeight
      Else
        If Me.DesiredSize.Height = 0 Then
          Me.Measure(Size)
        End If
        dblActualWidth = Me.DesiredSize.Width
        dblActualHeight = Me.DesiredSize.Height
      End If
      Width.Value = SalWindows.PixelsToFormUnits(CLng(dblActualWidth), False, Me)
      ' The reported height includes MaxDropDownHeight. With ActualHeight 22 and MaxDropDownHeight
      ' 100, the value converted is 122 pixels, which matches how SetSize splits a requested
      ' height.
      Height.Value = SalWindows.PixelsToFormUnits(CLng(dblActualHeight) + CLng(Me.MaxDropDownHeight), True, Me)
      Return True
    Catch e As Exception
      SalTrace.WriteLine("SalComboBox", "GetSize", "Exception occured: " + e.Message, TraceLevel.Error)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Only two states are reported: 5 when visible and 2 when hidden. An exception returns 0.
  ''' </summary>
  Public Function GetState() As Long Implements ISalWindow.GetState
    Try
      If MyBase.Visible = True Then
        Return 5 ' WIN_STATE_VISIBLE
      End If
      Return 2 ' WIN_STATE_HIDDEN
    Catch e As Exception
      SalTrace.WriteLine("SalComboBox", "GetState", "Exception occured: " + e.Message, TraceLevel.Error)
    End Try
  End Function

  ''' <summary>
  ''' A Length of zero or less yields an empty string. Otherwise the text is truncated, so "Apple"
  ''' with Length 3 gives "App" and a return value of 3. An exception returns 0.
  ''' </summary>
  Public Function GetText(ByRef strText As String, ByVal Length As Long) As Long Implements ISalWindow.GetText
    Try
      If Length > 0 Then
        strText = Strings.Left(MyBase.Text, CInt(Length))
      Else
        strText = String.Empty
      End If
      Return strText.Length
    Catch e As Exception
      SalTrace.WriteLine("SalComboBox", "GetText", "Exception occured: " + e.Message, TraceLevel.Error)
    End Try
  End Function

  ''' <summary>
  ''' X and Y are relative offsets added to the current position, not an absolute location as in
  ''' SetLocation.
  ''' </summary>
  Public Function MoveObject(ByVal X As Decimal, ByVal Y As Decimal) As Boolean Implements ISalWindow.MoveObject
    Try
      Dim xpixels As Integer = CInt(SalWindows.FormUnitsToPixels(X, False, Me))
      Dim ypixels As Integer = CInt(SalWindows.FormUnitsToPixels(Y, True, Me))
      MyBase.Left += xpixels
      MyBase.Top += ypixels

      Return True
    Catch e As Exception
      SalTrace.WriteLine("SalComboBox", "MoveObject", "Exception occured: " + e.Message, TraceLevel.Error)
      Return False
    End Try
  End Function

  Public Overloads Function SetLocation(ByVal X As Decimal, ByVal Y As Decimal) As Boolean Implements ISalWindow.SetLocation
    Try

      ' The position is set absolutely from form units, then adjusted for a toolbar below.
      MyBase.Left = CInt(SalWindows.FormUnitsToPixels(X, False, Me))
      MyBase.Top = CInt(SalWindows.FormUnitsToPixels(Y, True, Me))
      ' The first SalToolbar among the siblings shifts the control past it. For example, Y
      ' converting to 50 pixels with a toolbar docked at the top 28 pixels high gives Top = 78.
      ' Only that first toolbar is considered, and other dock styles leave the position unchanged.
      If Not Me.ParentControl Is Nothing Then
        For Each ctrl As IControl In Me.ParentControl.Controls
          Dim tb As SalToolbar = TryCast(ctrl, SalToolbar)
          If tb IsNot Nothing Then
            If tb.Dock = DockStyle.Top Then
              MyBase.Top += tb.Height
            ElseIf tb.Dock = DockStyle.Left Then
              MyBase.Left += tb.Width
            End If
            Exit For
          End If
        Next
      End If

      Return True
    Catch e As Exception
      SalTrace.WriteLine("SalComboBox", "SetLocation", e.Message, TraceLevel.Error)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Height covers the closed box plus its drop-down. The drop-down limit is the requested height
  ''' in pixels minus ActualHeight, so 122 pixels with ActualHeight 22 sets MaxDropDownHeight to
  ''' 100.
  ''' </summary>
  Public Function SetSize(ByVal Width As Decimal, ByVal Height As Decimal) As Boolean Implements ISalWindow.SetSize
    Try
      MyBase.Width = CInt(SalWindows.FormUnitsToPixels(Width, False, Me))
      Me.MaxDropDownHeight = CInt(SalWindows.FormUnitsToPixels(Height, True, Me)) - MyBase.ActualHeight

      Return True
    Catch e As Exception
      SalTrace.WriteLine("SalComboBox", "SetSize", "Exception occured: " + e.Message, TraceLevel.Error)
      Return False
    End Try
  End Function

  Public Function VisWinGetText() As String Implements ISalWindow.VisWinGetText
    Try
      Return MyBase.Text
    Catch e As Exception
      SalTrace.WriteLine("SalComboBox", "VisWinGetText", "Exception occured: " + e.Message, TraceLevel.Error)
      Return String.Empty
    End Try
  End Function

  ''' <summary>
  ''' Builds the mask by OR-ing the constant of every flag field that is True. The result starts at
  ''' 0, so the first assignment acts like an OR.
  ''' </summary>
  Public Function VisWinGetFlags() As Long Implements ISalWindow.VisWinGetFlags
    Dim lngRetVal As Long
    If m_Required = True Then lngRetVal = SalWindows.WF_Required ' RTYP_FLG_REQUIRED
    If m_NoClear = True Then lngRetVal = lngRetVal Or SalWindows.WF_NoClear ' RTYP_FLG_NO_CLEAR
    If m_NoClearEditFlag = True Then lngRetVal = lngRetVal Or SalWindows.WF_NoClearEditFlag ' RTYP_FLG_NO_CLEAR_EDITFLAG
    If m_EnableWhenNotNull = True Then lngRetVal = lngRetVal Or SalWindows.WF_EnableWhenNotNull ' RTYP_FLG_ENABLE_WHEN_NOT_NULL
    If m_FitPath = True Then lngRetVal = lngRetVal Or SalWindows.WF_FitPath ' RTYP_FLG_FIT_PATH
    If m_DisplayOnly = True Then lngRetVal = lngRetVal Or SalWindows.WF_DisplayOnly ' RTYP_FLG_DISPLAY_ONLY
    Return lngRetVal
  End Function

  ''' <summary>
  ''' WinFlags must equal exactly one flag constant. A combined mask or an unknown value matches no
  ''' Case, changes nothing and still returns True.
  ''' </summary>
  Public Overloads Function VisWinSetFlags(ByVal WinFlags As Long, ByVal bState As Boolean) As Boolean Implements ISalWindow.VisWinSetFlags
    Try
      Select Case WinFlags
        Case SalWindows.WF_Required ' RTYP_FLG_REQUIRED
          If bState = True Then m_Required = True Else m_Required = False
        Case SalWindows.WF_NoClear ' RTYP_FLG_NO_CLEAR
          If bState = True Then m_NoClear = True Else m_NoClear = False
        Case SalWindows.WF_NoClearEditFlag ' RTYP_FLG_NO_CLEAR_EDITFLAG
          If bState = True Then m_NoClearEditFlag = True Else m_NoClearEditFlag = False
        Case SalWindows.WF_EnableWhenNotNull ' RTYP_FLG_ENABLE_WHEN_NOT_NULL
          If bState = True Then m_EnableWhenNotNull = True Else m_EnableWhenNotNull = False
        Case SalWindows.WF_FitPath ' RTYP_FLG_FIT_PATH
          If bState = True Then m_FitPath = True Else m_FitPath = False
        Case SalWindows.WF_DisplayOnly ' RTYP_FLG_DISPLAY_ONLY
          ' Display-only also disables or re-enables the control, so the flag and Enabled stay in
          ' step when changed here.
          If bState = True Then
            m_DisplayOnly = True
            MyBase.Enabled = False
          Else
            m_DisplayOnly = False
            MyBase.Enabled = True
          End If
      End Select
      Return True
    Catch e As Exception
      SalTrace.WriteLine("SalComboBox", "VisWinSetFlags", "Exception occured: " + e.Message, TraceLevel.Error)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Thin wrappers over SalWindows that pass this control as context. If SalWindows throws, the
  ''' result is 0.
  ''' </summary>
  Public Function FormUnitsToPixels(ByVal FormUnits As Decimal, ByVal bVertical As Boolean) As Long Implements ISalWindow.FormUnitsToPixels
    Try
      Return SalWindows.FormUnitsToPixels(FormUnits, bVertical, Me)
    Catch e As Exception
      SalTrace.WriteLine("SalComboBox", "FormUnitsToPixels", "Exception occured: " + e.Message, TraceLevel.Error)
    End Try
  End Function

  Public Function PixelsToFormUnits(ByVal NumPixels As Long, ByVal bVertical As Boolean) As Decimal Implements ISalWindow.PixelsToFormUnits
    Try
      Return SalWindows.PixelsToFormUnits(NumPixels, bVertical, Me)
    Catch e As Exception
      SalTrace.WriteLine("SalComboBox", "PixelsToFormUnits", "Exception occured: " + e.Message, TraceLevel.Error)
    End Try
  End Function

  ''' <summary>
  ''' Looks for the first control on the parent form whose runtime class name is exactly "StatusBar"
  ''' and returns its text cut to MaxLen characters. If none is found, Text is left unchanged and 0
  ''' is returned.
  ''' </summary>
  Public Function StatusGetText(ByRef Text As String, ByVal MaxLen As Long) As Long Implements ISalWindow.StatusGetText
    Dim StatusText As String = String.Empty

    Dim ParentForm As Form = SalManagedForm.GetParentForm(Me)

    Try
      ' A missing parent form makes this access throw inside the Try, so the method logs the error
      ' and returns 0.
      For intIndex As Integer = 0 To ParentForm.Controls.Count - 1
        If TypeName(ParentForm.Controls.Item(intIndex)) = "StatusBar" Then
          Text = Strings.Left(ParentForm.Controls.Item(intIndex).Text, CInt(MaxLen))
          StatusText = Text
          Exit For
        End If
      Next
      Return StatusText.Length
    Catch e As Exception
      SalTrace.WriteLine("SalComboBox", "StatusGetText", "Exception occured: " + e.Message, TraceLevel.Error)
    End Try
  End Function

  ''' <summary>
  ''' Returns True only when a control named by class "StatusBar" was found and its text was set.
  ''' With no status bar it returns False, as it also does after an exception.
  ''' </summary>
  Public Function StatusSetText(ByVal Text As String) As Boolean Implements ISalWindow.StatusSetText
    Dim bStatus As Boolean = False
    Dim ParentForm As Form = SalManagedForm.GetParentForm(Me)

    Try
      For intIndex As Integer = 0 To ParentForm.Controls.Count - 1
        If TypeName(ParentForm.Controls(intIndex)) = "StatusBar" Then
          ParentForm.Controls(intIndex).Text = Text
          bStatus = True
          Exit For
        End If
      Next

      Return bStatus
    Catch e As Exception
      SalTrace.WriteLine("SalComboBox", "StatusSetText", "Exception occured: " + e.Message, TraceLevel.Error)
    End Try
  End Function

  ''' <summary>
  ''' Delegates to SalWindows using this control's property collection, and returns whatever that
  ''' lookup reports.
  ''' </summary>
  Public Function WindowGetProperty(ByVal Name As String, ByRef Value As String) As Boolean Implements ISalWindow.WindowGetProperty
    Return SalWindows.GetSalProperty(m_SalProperties, Name, Value)
  End Function

  ''' <summary>
  ''' Sets cursor for given Window. 
  ''' Since cursor could be either Cursor type defined by System.Windows.Input namesapace or 
  ''' byterray as typed in RC file, first argument is object
  ''' </summary>
  Public Overloads Function CursorSet(ByVal curResource As Object, ByVal lngType As Long) As Boolean Implements ISalWindow.CursorSet
    ' Only a Cursor instance or a byte array is forwarded. Any other object, including Nothing,
    ' falls through and returns False.
    If Not curResource Is Nothing Then
      If TypeOf curResource Is System.Windows.Input.Cursor Then
        Return CursorSet(CType(curResource, System.Windows.Input.Cursor), lngType)
      ElseIf TypeOf curResource Is Byte() Then
        Return CursorSet(CType(curResource, Byte()), lngType)
      End If
    End If
  End Function

  ''' <summary>
  ''' The normal cursor is shown at once and also remembered. The drag and no-drag cursors are only
  ''' stored. An unknown lngType or a Nothing cursor returns False without changing anything.
  ''' </summary>
  Public Overloads Function CursorSet(ByVal curResource As Cursor, ByVal lngType As Long) As Boolean
    ' Sets cursor for given Window.
    Dim bRetVal As Boolean = False

    If curResource Is Nothing Then
      SalTrace.WriteLine("SalComboBox", "CursorSet", "Argument 'curResource As Cursor' is null", TraceLevel.Error)
      Return bRetVal
    End If

    Select Case lngType
      Case SalWindows.CURSOR_Window   ' WIN_CRS_NORMAL
        Me.Cursor = curResource
        m_NormalCursor = curResource
        bRetVal = True
      Case SalWindows.CURSOR_DragDrop   ' WIN_CRS_DRAG
        m_DragCursor = curResource
        bRetVal = True
      Case SalWindows.CURSOR_DisableDrop   ' WIN_CRS_NO_DRAG
        m_NoDragCursor = curResource
        bRetVal = True
      Case Else
        SalTrace.WriteLine("SalTextBox", "CursorSet", "Incorrect value given for second argument 'lngType'", TraceLevel.Warning)
    End Select
    Return bRetVal

  End Function

  ''' <summary>
  ''' Clearing the normal cursor restores the arrow and stores it as the normal cursor. Clearing the
  ''' drag or no-drag cursor sets that field to Nothing.
  ''' </summary>
  Public Function CursorClear(ByVal lngType As Long) As Boolean Implements ISalWindow.CursorClear
    Dim bRetVal As Boolean = False

    Select Case lngType
      Case SalWindows.CURSOR_Window   ' WIN_CRS_NORMAL
        Me.Cursor = Cursors.Arrow
        m_NormalCursor = Me.Cursor
        bRetVal = True
      Case SalWindows.CURSOR_DragDrop   ' WIN_CRS_DRAG
        m_DragCursor = Nothing
        bRetVal = True
      Case SalWindows.CURSOR_DisableDrop   ' WIN_CRS_NO_DRAG
        m_NoDragCursor = Nothing
        bRetVal = True
      Case Else
        SalTrace.WriteLine("SalTextBox", "CursorClear", "Incorrect value given for argument 'lngType'", TraceLevel.Warning)
    End Select
    Return bRetVal
  End Function

  Public Function CursorSetFile(ByVal sFile As String, ByVal lngType As Long) As Boolean Implements ISalWindow.CursorSetFile
    Dim bRetVal As Boolean = False

    ' Both Nothing and an empty path are rejected before any attempt to load.
    If sFile Is Nothing OrElse sFile = String.Empty Then
      SalTrace.WriteLine("SalComboBox", "CursorSetFile", "Argument 'sFile As String' is null", TraceLevel.Error)
      Return bRetVal
    End If
    Dim crs As Cursor
    Try
      ' The Cursor constructor loads the file. A missing or unreadable file is logged here, and
      ' the method then returns False.
      crs = New Cursor(sFile)
    Catch ex As Exception
      SalTrace.WriteLine("SalComboBox", "CursorSetFile", "Exception occured: " + ex.Message, TraceLevel.Error)
      crs = Nothing
    End Try

    ' lngType is checked only after a cursor was loaded, so a bad file with a bad type logs only
    ' the load failure.
    If Not crs Is Nothing Then
      Select Case lngType
        Case SalWindows.CURSOR_Window   ' WIN_CRS_NORMAL
          Me.Cursor = crs
          m_NormalCursor = crs
          bRetVal = True
        Case SalWindows.CURSOR_DragDrop   ' WIN_CRS_DRAG
          m_DragCursor = crs
          bRetVal = True
        Case SalWindows.CURSOR_DisableDrop   ' WIN_CRS_NO_DRAG
          m_NoDragCursor = crs
          bRetVal = True
        Case Else
          SalTrace.WriteLine("SalTextBox", "CursorSetFile", "Incorrect value given for argument 'lngType'", TraceLevel.Warning)
      End Select
    End If
    Return bRetVal
  End Function

  ''' <summary>
  ''' Called by the Object overload when the resource is a byte array. The bytes are read as cursor
  ''' data from a MemoryStream; the assignment rules match CursorSetFile.
  ''' </summary>
  Public Overloads Function CursorSet(ByVal bytes As Byte(), ByVal lngType As Long) As Boolean
    Dim bRetVal As Boolean = False

    If bytes Is Nothing Then
      SalTrace.WriteLine("SalPicture", "CursorSetFile", "Argument 'byte array is null", TraceLevel.Error)
      Return bRetVal
    End If
    Dim crs As Cursor
    Try
      Dim stream As New System.IO.MemoryStream(bytes)
      crs = New Cursor(stream)
    Catch ex As Exception
      SalTrace.WriteLine("SalPicture", "CursorSetFile", ex.Message, TraceLevel.Error)
      crs = Nothing
    End Try

    If Not crs Is Nothing Then
      Select Case lngType
        Case SalWindows.CURSOR_Window   ' WIN_CRS_NORMAL
          Me.Cursor = crs
          m_NormalCursor = crs
          bRetVal = True
        Case SalWindows.CURSOR_DragDrop   ' WIN_CRS_DRAG
          m_DragCursor = crs
          bRetVal = True
        Case SalWindows.CURSOR_DisableDrop   ' WIN_CRS_NO_DRAG
          m_NoDragCursor = crs
          bRetVal = True
        Case Else
          SalTrace.WriteLine("SalTextBox", "CursorSetFile", "Incorrect value given for argument 'lngType'", TraceLevel.Warning)
      End Select
    End If
    Return bRetVal

  End Function
#End Region

#Region "ISalField"
  ''' <summary>
  ''' Empties the text and sets SelectedIndex to -1, which means no item is selected.
  ''' </summary>
  Public Function ClearField() As Boolean Implements ISalControl.ClearField
    Try
      ' m_bIndexChangedByCode stays True while Text and SelectedIndex change, so those changes can
      ' be told apart from user input.
      Me.m_bIndexChangedByCode = True
      Me.Text = String.Empty
      Me.SelectedIndex = -1
      Me.m_bIndexChangedByCode = False
      Return True
    Catch ex As Exception
      SalTrace.WriteLine("SalComboBox", "ClearField", "Exception occurred: " + ex.Message, TraceLevel.Error)
      ' The flag is lowered on the failure path too, so it never stays True after this method
      ' returns.
      Me.m_bIndexChangedByCode = False
      Return False
    End Try
  End Function
#End Region

End Class

End Namespace
