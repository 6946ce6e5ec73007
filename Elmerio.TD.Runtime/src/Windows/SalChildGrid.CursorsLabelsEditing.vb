' Implements the window, control, cursor, clipboard-editing, summary-row and row-flag members that
' SalChildGrid exposes through its SAL interfaces. Window flags and cursors are kept in member
' fields, so later reads and drag handling see what these setters stored. Edit operations look up
' the selected column's handler in m_SalColumnHandler and branch on its concrete column type
' (date, decimal, long, string). Variable lookup reads and writes cells of the current DataTable
' row, or walks the ParentControl chain to find enclosing containers. Row queries scan every row
' index and test flags through the row-flag helpers.
Imports System.ComponentModel
Imports System.Windows.Controls
Imports System.Windows.Automation.Peers
Imports System.Windows.Automation.Provider
Imports System.Windows.Automation
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports Elmerio.TD.Runtime.Wpf.Emulation.DataGrid
Imports Elmerio.TD.Runtime.Wpf.Common
Imports Elmerio.TD.Runtime.Wpf.Common.Labels
Imports Elmerio.TD.Runtime.Windows.Automation
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.Data

Namespace Windows

  Partial Public Class SalChildGrid
    Inherits ExtendedDataGrid
    Implements IMessageable
    Implements ISalParentWindow
    Implements ISalGrid
    Implements IVarLookupTopLevel
    Implements ISalDragDrop

#Region "ISalWindow Members"

    ''' <summary>
    ''' Scans the parent form's controls in index order and writes the text into the first one whose
    ''' runtime type name is exactly "StatusBar"; returns False when the form has no such control.
    ''' </summary>
    Public Function StatusSetText(Text As String) As Boolean Implements Windows.ISalWindow.StatusSetText

      Dim bTextSet As Boolean = False
      Dim currentForm As Wpf.Emulation.Form = SalManagedForm.GetParentForm(Me)
      Dim endCounter As Integer = currentForm.Controls.Count - 1
      For tempCounter As Integer = 0 To endCounter Step 1
        ' TypeName compares the simple class name, so a subclass with another name is not matched.
        If TypeName(currentForm.Controls(tempCounter)) = "StatusBar" Then
          currentForm.Controls(tempCounter).Text = Text
          bTextSet = True
          Exit For
        End If
      Next
      Return bTextSet

    End Function

    ''' <summary>
    ''' Reads through this property return Nothing; VisWinGetText is the member that returns the
    ''' base control's text.
    ''' </summary>
    Public Property Text() As String Implements Windows.ISalWindow.Text

      Get
        Return Nothing
      End Get
      Set(Value As String)
        MyBase.Text = Value
      End Set

    End Property

    ''' <summary>
    ''' Resets m_ContextMenuColumnIndex and marks m_HasCustomMenu before attaching the menu as this
    ''' grid's ContextMenu; the result is False only when an exception is thrown, such as a failed
    ''' cast in the last branch.
    ''' </summary>
    Public Function TrackPopupMenu(menuName As SalContextMenu, flags As Long, xPos As Long, yPos As Long) As Boolean Implements ISalWindow.TrackPopupMenu

      Try
        m_ContextMenuColumnIndex = -1
        Dim popupPoint As New System.Drawing.Point(CInt(xPos), CInt(yPos))
        m_HasCustomMenu = True
        ' Every listed flag value and any other value end with the same menu assigned; only the
        ' final branch goes through an explicit cast.
        If flags = 12292 Then
          ContextMenu = menuName
        ElseIf flags = 12288 Then
          ContextMenu = menuName
        ElseIf flags = 12296 Then
          ContextMenu = menuName
        ElseIf flags = 0 Then
          ContextMenu = menuName
        Else
          ContextMenu = CType(menuName, System.Windows.Controls.ContextMenu)
        End If
        Return True

      Catch ex As Exception
        SalTrace.WriteLine("SalButton", "TrackPopupMenu", "Exception occured.", TraceLevel.Error)
        Return False
      End Try

    End Function

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Function Update() As Boolean Implements ISalWindow.Update
      Return True
    End Function

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Overloads Property Visible() As Boolean Implements Windows.ISalWindow.Visible
      Get
        Return MyBase.Visible
      End Get
      Set(Value As Boolean)
        MyBase.Visible = Value
      End Set
    End Property

    Public Function VisWinGetText() As String Implements Windows.ISalWindow.VisWinGetText
      Return MyBase.Text
    End Function

    ''' <summary>
    ''' WinFlags is matched against single constants, so a combined mask only takes effect if it
    ''' equals one of them exactly; an unmatched value changes nothing but still returns True.
    ''' </summary>
    Public Function VisWinSetFlags(WinFlags As Long, bState As Boolean) As Boolean Implements ISalWindow.VisWinSetFlags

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
        ' Display-only mode also drives Enabled, so clearing this flag re-enables the grid even if
        ' it was disabled some other way.
        Case SalWindows.WF_DisplayOnly
          If bState Then
            m_DisplayOnly = True
            Enabled = False
          Else
            m_DisplayOnly = False
            Enabled = True
          End If

      End Select
      Return True

    End Function

    ''' <summary>
    ''' Builds the mask by OR-ing one constant per true field, starting from a Long that defaults to
    ''' 0; for example with only m_Required and m_DisplayOnly set, the result is WF_Required Or
    ''' WF_DisplayOnly, and with none set it is 0.
    ''' </summary>
    Public Function VisWinGetFlags() As Long Implements ISalWindow.VisWinGetFlags

      Dim lFlags As Long
      If m_Required = True Then
        lFlags = SalWindows.WF_Required
      End If
      If m_NoClear = True Then
        lFlags = lFlags Or SalWindows.WF_NoClear
      End If
      If m_NoClearEditFlag = True Then
        lFlags = lFlags Or SalWindows.WF_NoClearEditFlag
      End If
      If m_EnableWhenNotNull = True Then
        lFlags = lFlags Or SalWindows.WF_EnableWhenNotNull
      End If
      If m_FitPath = True Then
        lFlags = lFlags Or SalWindows.WF_FitPath
      End If
      If m_DisplayOnly = True Then
        lFlags = lFlags Or SalWindows.WF_DisplayOnly
      End If
      Return lFlags

    End Function

    ''' <summary>
    ''' The body is empty, so the function returns the Boolean default False for every style and
    ''' state.
    ''' </summary>
    Public Function VisWinSetStyle(nStyle As Long, bState As Boolean) As Boolean Implements ISalWindow.VisWinSetStyle

    End Function

#End Region

#Region "ISalParentWindow Members"

    ''' <summary>
    ''' Looks the name up in m_SalProperties and fills Value through ByRef; the Boolean result comes
    ''' from GetSalProperty.
    ''' </summary>
    Public Function WindowGetProperty(Name As String, ByRef Value As String) As Boolean Implements Windows.ISalParentWindow.WindowGetProperty
      Return SalWindows.GetSalProperty(m_SalProperties, Name, Value)
    End Function

#End Region

#Region "ISalWindow Cursor Members"

    ''' <summary>
    ''' Anything other than a Cursor or a byte array, including Nothing, returns False without
    ''' tracing.
    ''' </summary>
    Public Function CursorSet(curResource As Object, lngType As Long) As Boolean Implements Windows.ISalWindow.CursorSet

      ' The CType calls give the argument a static type, so VB binds to the typed overloads below
      ' instead of calling this Object overload again.
      If curResource IsNot Nothing Then
        If (TypeOf curResource Is System.Windows.Input.Cursor) Then
          Return Me.CursorSet(CType(curResource, System.Windows.Input.Cursor), lngType)
        ElseIf TypeOf curResource Is Byte() Then
          Return Me.CursorSet(CType(curResource, Byte()), lngType)
        End If
      End If

    End Function

    ''' <summary>
    ''' Only CURSOR_Window changes the visible cursor now; the two drag types are just stored in
    ''' m_DragCursor and m_NoDragCursor, and an unknown type is traced and returns False with no
    ''' field changed.
    ''' </summary>
    Public Function CursorSet(curResource As System.Windows.Input.Cursor, lngType As Long) As Boolean

      Dim bSuccess As Boolean = False

      If (curResource Is Nothing) Then
        SalTrace.WriteLine("SalPicture", "CursorSet", "Argument 'curResource As Cursor' is null", TraceLevel.Error)
      Else
        Select Case lngType
          Case SalWindows.CURSOR_Window
            Me.Cursor = curResource
            ' m_NormalCursor remembers the window cursor so it can be restored after another
            ' cursor is shown.
            m_NormalCursor = curResource
            bSuccess = True
          Case SalWindows.CURSOR_DragDrop
            m_DragCursor = curResource
            bSuccess = True
          Case SalWindows.CURSOR_DisableDrop
            m_NoDragCursor = curResource
            bSuccess = True
          Case Else
            SalTrace.WriteLine("SalTextBox", "CursorSet", "Incorrect value given for second argument 'lngType'", TraceLevel.Warning)
        End Select
      End If

      Return bSuccess

    End Function

    ''' <summary>
    ''' CURSOR_Window resets to the standard arrow and records it as the normal cursor, while the
    ''' drag types are cleared to Nothing; any other type is traced and returns False.
    ''' </summary>
    Public Function CursorClear(lngType As Long) As Boolean Implements Windows.ISalWindow.CursorClear

      Dim bSuccess As Boolean = False

      Select Case lngType
        Case SalWindows.CURSOR_Window
          Me.Cursor = System.Windows.Input.Cursors.Arrow
          ' Reads the cursor back from the property so m_NormalCursor holds exactly what the
          ' control now uses.
          m_NormalCursor = Me.Cursor
          bSuccess = True
        Case SalWindows.CURSOR_DragDrop
          m_DragCursor = Nothing
          bSuccess = True
        Case SalWindows.CURSOR_DisableDrop
          m_NoDragCursor = Nothing
          bSuccess = True
        Case Else
          SalTrace.WriteLine("SalTextBox", "CursorClear", "Incorrect value given for argument 'lngType'", TraceLevel.Warning)
      End Select

      Return bSuccess

    End Function

    ''' <summary>
    ''' A null or empty path is traced and returns False before any file access is tried.
    ''' </summary>
    Public Function CursorSetFile(sFile As String, lngType As Long) As Boolean Implements Windows.ISalWindow.CursorSetFile

      Dim bSuccess As Boolean = False

      If (sFile Is Nothing) OrElse (sFile = String.Empty) Then
        SalTrace.WriteLine("SalPicture", "CursorSetFile", "Argument 'sFile As String' is null", TraceLevel.Error)
      Else
        Dim newCursor As System.Windows.Input.Cursor
        ' The Cursor constructor throws for a missing or unreadable file; the exception is traced
        ' and newCursor set to Nothing, so the method returns False instead of propagating it.
        Try
          newCursor = New System.Windows.Input.Cursor(sFile)
        Catch ex As Exception
          SalTrace.WriteLine("SalPicture", "CursorSetFile", ex.Message, TraceLevel.Error)
          newCursor = Nothing
        End Try
        ' The file is loaded before lngType is checked, so an invalid type still reads the file
        ' and then returns False with no field changed.
        If (Not (newCursor Is Nothing)) Then
          Select Case lngType
            Case SalWindows.CURSOR_Window
              Me.Cursor = newCursor
              m_NormalCursor = newCursor
              bSuccess = True
            Case SalWindows.CURSOR_DragDrop
              m_DragCursor = newCursor
              bSuccess = True
            Case SalWindows.CURSOR_DisableDrop
              m_NoDragCursor = newCursor
              bSuccess = True
            Case Else
              SalTrace.WriteLine("SalTextBox", "CursorSetFile", "Incorrect value given for argument 'lngType'", TraceLevel.Warning)
          End Select
        End If
      End If

      Return bSuccess

    End Function

    ''' <summary>
    ''' Same flow as CursorSetFile, except the cursor is read from in-memory bytes through a
    ''' MemoryStream rather than from a path.
    ''' </summary>
    Public Function CursorSet(bytes As Byte(), lngType As Long) As Boolean

      Dim bSuccess As Boolean = False

      If bytes Is Nothing Then
        SalTrace.WriteLine("SalPicture", "CursorSetFile", "Argument 'byte array is null", TraceLevel.Error)
      Else
        Dim newCursor As System.Windows.Input.Cursor
        Try
          Dim bitStream As IO.Stream = New IO.MemoryStream(bytes)
          ' Malformed cursor data makes this constructor throw; the catch below turns that into a
          ' traced error and a False result.
          newCursor = New System.Windows.Input.Cursor(bitStream)
        Catch ex As Exception
          SalTrace.WriteLine("SalPicture", "CursorSetFile", ex.Message, TraceLevel.Error)
          newCursor = Nothing
        End Try
        If Not (newCursor Is Nothing) Then
          Select Case lngType
            Case SalWindows.CURSOR_Window
              Me.Cursor = newCursor
              m_NormalCursor = newCursor
              bSuccess = True
            Case SalWindows.CURSOR_DragDrop
              m_DragCursor = newCursor
              bSuccess = True
            Case SalWindows.CURSOR_DisableDrop
              m_NoDragCursor = newCursor
              bSuccess = True
            Case Else
              SalTrace.WriteLine("SalTextBox", "CursorSetFile", "Incorrect value given for argument 'lngType'", TraceLevel.Warning)
          End Select
        End If
      End If

      Return bSuccess

    End Function

#End Region

#Region "ISalWindow Dropfile Members"

    ''' <summary>
    ''' Only toggles AllowDrop on the grid; the result is True whatever value is passed.
    ''' </summary>
    Public Function DropFilesAcceptFiles(bAccept As Boolean) As Boolean Implements ISalControl.DropFilesAcceptFiles
      Me.AllowDrop = bAccept
      Return True
    End Function

#End Region

#Region "ISalGrid Members"

    ''' <summary>
    ''' Dynamically looks for and returns the correct column from any row, irrespective if column is bound or unbound, and whether the grid is in scope or not
    ''' </summary>
    ''' <param name="memberName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFromAnyForm(memberName As String) As Object Implements IVarLookupTopLevel.GetFromAnyForm

      ' CurrentRowNum must index an existing row of DataTable; the column scan below only runs
      ' within that row.
      Dim rw As DataRow = Me.DataTable.Rows(CurrentRowNum)

      ' Column names are compared one at a time and the first exact match returns that cell; if no
      ' column matches, Nothing is returned.
      For i As Integer = 0 To DataTable.Columns.Count - 1

        Dim dataCol As DataColumn = DataTable.Columns(i)
        If dataCol.ColumnName = memberName Then
          Return rw(i)
        End If

      Next

      Return Nothing

    End Function

    ''' <summary>
    ''' Dynamically find DataColumn from any row based on name and sets value 
    ''' </summary>
    ''' <param name="memberName"></param>
    ''' <param name="memberValue"></param>
    ''' <remarks></remarks>
    Public Sub SetOnAnyForm(memberName As String, memberValue As Object) Implements IVarLookupTopLevel.SetOnAnyForm

      ' Writes to the current row only, and every column whose name matches is assigned because
      ' the loop has no early exit; when nothing matches, the call does nothing and reports
      ' nothing.
      Dim rw As DataRow = DataTable.Rows(CurrentRowNum)

      For i As Integer = 0 To DataTable.Columns.Count - 1
        If DataTable.Columns(i).ColumnName = memberName Then
          rw.Item(i) = memberValue
        End If
      Next

    End Sub

#End Region

#Region "IVarLookupTopLevel Members"

    ''' <summary>
    ''' A Parent that implements IVarLookupMDI is returned directly; otherwise the search starts at
    ''' the grandparent and climbs ParentControl links until one implements it or the chain ends.
    ''' Any exception is traced and the result is Nothing.
    ''' </summary>
    Public Function GetMDI() As IVarLookupMDI Implements IVarLookupTopLevel.GetMDI

      Try
        If TypeOf Me.Parent Is IVarLookupMDI Then
          Return CType(Me.Parent, IVarLookupMDI)

        ElseIf Me.Parent IsNot Nothing Then
          ' The immediate parent was already tested above, so the walk begins one level higher.
          Dim ctrl As IControl = ParentControl.ParentControl
          Do While (ctrl IsNot Nothing)
            If TypeOf ctrl Is IVarLookupMDI Then
              Return CType(ctrl, IVarLookupMDI)
            End If
            ctrl = ctrl.ParentControl
          Loop
        End If
      Catch ex As Exception
        SalTrace.WriteLine("SalChildGrid", "GetMDI", ex.Message, TraceLevel.Error)
      End Try

      Return Nothing

    End Function

    ''' <summary>
    ''' Finds the nearest enclosing IVarLookupParent while skipping tab containers. For a grid on a
    ''' TabPage inside a SalTabControl on a form, the TabPage is rejected here, the walk skips the
    ''' SalTabControl, and the form is returned if it implements the interface.
    ''' </summary>
    Public Function GetParent() As IVarLookupParent Implements IVarLookupTopLevel.GetParent

      Try

        ' If ParentControl is not an IControl this cast throws, which the Catch block traces
        ' before returning Nothing.
        Dim ctrl As IControl = CType(Me.ParentControl, IControl)

        If TypeOf ctrl Is IVarLookupParent AndAlso Not (TypeOf ctrl Is Wpf.Emulation.TabPage) Then
          Return CType(ctrl, IVarLookupParent)

        ElseIf Me.Parent IsNot Nothing Then

          ctrl = ParentControl.ParentControl
          Do While (ctrl IsNot Nothing)

            ' The loop skips SalTabControl, while the first test skips TabPage, so neither tab
            ' level is ever taken as the lookup parent.
            If TypeOf ctrl Is IVarLookupParent AndAlso Not (TypeOf ctrl Is SalTabControl) Then
              Return CType(ctrl, IVarLookupParent)
            End If

            ctrl = ctrl.ParentControl
          Loop
        End If
      Catch ex As Exception
        SalTrace.WriteLine("SalChildGrid", "GetParent", ex.Message, TraceLevel.Error)
      End Try

      Return Nothing
    End Function

    ''' <summary>
    ''' Short form that does not ask the helper to raise an error when the name is missing.
    ''' </summary>
    Public Function LateGet(varName As String) As Object Implements IVarLookupTopLevel.LateGet
      Return LateGet(varName, False)
    End Function

    ''' <summary>
    ''' SalReflection.LateGetHelper resolves varName against this grid and fills value through
    ''' ByRef; when it returns False the result is Nothing, which looks the same as a variable whose
    ''' value is Nothing.
    ''' </summary>
    Public Function LateGet(varName As String, errorOnNotFound As Boolean) As Object Implements IVarLookupTopLevel.LateGet

      Dim value As Object = Nothing
      If (SalReflection.LateGetHelper(Me, varName, value, errorOnNotFound)) Then
        Return value
      End If

      Return Nothing

    End Function

    ''' <summary>
    ''' Short form that passes errorOnNotFound as False to the full overload.
    ''' </summary>
    Public Sub LateSet(varName As String, newValue As Object) Implements IVarLookupTopLevel.LateSet
      LateSet(varName, newValue, False)
    End Sub

    ''' <summary>
    ''' All resolution and assignment happen in SalReflection.LateSetHelper, and its result is not
    ''' checked here.
    ''' </summary>
    Public Sub LateSet(varName As String, newValue As Object, errorOnNotFound As Boolean) Implements IVarLookupTopLevel.LateSet
      SalReflection.LateSetHelper(Me, varName, newValue, errorOnNotFound)
    End Sub

#End Region

    ''' <summary>
    ''' Leaves the grid's data as it is and always reports success.
    ''' </summary>
    Public Function ClearField() As Boolean Implements ISalControl.ClearField

      Return True

    End Function

    ''' <summary>
    ''' The body is empty, so the Boolean default False is returned and the tab order does not
    ''' change.
    ''' </summary>
    Public Function VisWinSetTabOrder(insertAfterControl As ISalControl) As Boolean Implements ISalControl.VisWinSetTabOrder


    End Function

    ''' <summary>
    ''' Label state follows the grid, so disabling the grid also greys out its linked label when one
    ''' is attached.
    ''' </summary>
    Public Function DisableControlAndLabel() As Boolean Implements ISalControl.DisableControlAndLabel

      Me.Enabled = False

      'Disable label
      If m_lblMyLabel IsNot Nothing Then
        m_lblMyLabel.Enabled = False
      End If

      Return True

    End Function

    Public Function EnableControlAndLabel() As Boolean Implements ISalControl.EnableControlAndLabel

      Me.Enabled = True

      'Enable label
      If m_lblMyLabel IsNot Nothing Then
        m_lblMyLabel.Enabled = True
      End If

      Return True

    End Function

    ''' <summary>
    ''' Returns False without touching the label when the grid is already hidden, so hiding twice
    ''' reports failure the second time.
    ''' </summary>
    Public Function HideControlAndLabel() As Boolean Implements ISalControl.HideControlAndLabel

      If Not MyBase.Visible Then
        Return False
      End If

      Hide()

      'hide label
      If (Not (m_lblMyLabel Is Nothing)) Then
        m_lblMyLabel.Visible = False
      End If
      Return True

    End Function

    ''' <summary>
    ''' Resolves m_labelName to a Label among the sibling controls of ParentControl; the first
    ''' control with that name and a Label type is taken, and when none matches or no name is set,
    ''' Label stays unchanged.
    ''' </summary>
    Public Sub InitializeLabel() Implements ISalControl.InitializeLabel

      If Not String.IsNullOrEmpty(m_labelName) Then

        Dim ctrl As IControl

        ' ParentControl must be set before this runs, since its Controls collection is read
        ' directly.
        For Each ctrl In ParentControl.Controls

          If ctrl.Name = m_labelName AndAlso TypeOf ctrl Is Wpf.Emulation.Label Then

            Me.Label = CType(ctrl, Wpf.Emulation.Label)
            Exit For

          End If

        Next

      End If

    End Sub

    ''' <summary>
    ''' Unlike HideControlAndLabel, this does not check the current visibility and always returns
    ''' True.
    ''' </summary>
    Public Function ShowControlAndLabel() As Boolean Implements ISalControl.ShowControlAndLabel

      MyBase.Show()

      'Show label
      If (Not (m_lblMyLabel Is Nothing)) Then
        m_lblMyLabel.Visible = True
      End If
      Return True

    End Function

    ''' <summary>
    ''' Returns 1 on every call and leaves strText unchanged, whatever Length is.
    ''' </summary>
    Public Function GetControlLabelText(ByRef strText As String, Length As Long) As Long Implements ISalControl.GetControlLabelText

      Return 1

    End Function

    ''' <summary>
    ''' Returns True even when no label is attached and nothing is written.
    ''' </summary>
    Public Function SetControlLabelText(strText As String) As Boolean Implements ISalControl.SetControlLabelText
      If (m_lblMyLabel IsNot Nothing) Then
        m_lblMyLabel.Text = strText
      End If
      Return True
    End Function

    ''' <summary>
    ''' A label is exposed as a window only when SalManagedForm.bStaticsAsWindows is on and the
    ''' Label object implements ISalWindow; in every other case the result is Nothing.
    ''' </summary>
    Public Function GetWindowLabel() As ISalWindow Implements ISalControl.GetWindowLabel
      If SalManagedForm.bStaticsAsWindows AndAlso TypeOf Me.Label Is ISalWindow Then
        Return CType(Me.Label, ISalWindow)
      End If
      Return Nothing
    End Function

#Region "Color Methods"

    ''' <summary>
    ''' A value of -1 leaves that color unchanged, so a caller can set only one of the two; for
    ''' example (-1, c) changes only AltRowColorOdd. nColor1 feeds the even rows and nColor2 the odd
    ''' rows.
    ''' </summary>
    Public Function GridSetAltRowBackColors(nColor1 As SalDecimal, nColor2 As SalDecimal) As Boolean Implements ISalGrid.GridSetAltRowBackColors

      If nColor1 <> -1 Then
        Dim newColor As System.Drawing.Color = SalWindows.SalColorToDotNetColor(CLng(nColor1.Value), 0)
        AltRowColorEven = newColor
      End If

      If nColor2 <> -1 Then
        Dim newColor As System.Drawing.Color = SalWindows.SalColorToDotNetColor(CLng(nColor2.Value), 0)
        AltRowColorOdd = newColor
      End If

      Return True

    End Function

#End Region

#Region "Edit Methods"

    ''' <summary>
    ''' Runs only when Can_Cut allows it, meaning an editable column with a non-empty value. The
    ''' value goes to the clipboard first and is then replaced with an empty value of the column's
    ''' own type, so a column type not listed below is copied but keeps its value.
    ''' </summary>
    Public Function C_u_t() As Boolean Implements ISalGrid.C_u_t

      If Me.Can_Cut() Then

        Dim currentCol As Integer = SelectedColumnIndex
        If currentCol <> -1 Then
          Dim col As SalColumn = m_SalColumnHandler(currentCol)
          Dim o As Object = col.CurrentCellValue
          Wpf.Emulation.Clipboard.SetDataObject(o)
          If TypeOf col Is SalColumnDate Then
            Dim dateColumn As SalColumnDate = CType(col, SalColumnDate)
            ' The date and numeric columns get freshly built SalDate, SalDecimal and SalLong
            ' values, and the string column gets String.Empty.
            Dim value As New SalDate(New Object)
            dateColumn.NullableValue = value
          ElseIf TypeOf col Is SalColumnDecimal Then
            Dim decimalColumn As SalColumnDecimal = CType(col, SalColumnDecimal)
            Dim value As New SalDecimal(True)
            decimalColumn.NullableValue = value
          ElseIf TypeOf col Is SalColumnLong Then
            Dim longColumn As SalColumnLong = CType(col, SalColumnLong)
            Dim value As New SalLong(True)
            longColumn.NullableValue = value
          ElseIf TypeOf col Is SalColumnString Then
            Dim stringColumn As SalColumnString = CType(col, SalColumnString)
            stringColumn.NullableValue = String.Empty
          End If
        End If

        Return True

      End If

      Return False

    End Function

    ''' <summary>
    ''' Returns False when no column is selected, when the column is read-only, or when its type is
    ''' not one of the four handled here; otherwise True only if the current value is non-null, or
    ''' non-empty for strings.
    ''' </summary>
    Public Function Can_Cut() As Boolean Implements ISalGrid.Can_Cut

      Dim currentCol As Integer = SelectedColumnIndex
      If currentCol = -1 Then
        Return False
      End If
      Dim col As SalColumn = m_SalColumnHandler(currentCol)
      If col.Editable Then
        If TypeOf col Is SalColumnDate Then
          Dim dateColumn As SalColumnDate = CType(col, SalColumnDate)
          Dim value As SalDate = dateColumn.NullableValue
          Return Not value.IsNull
        ElseIf TypeOf col Is SalColumnDecimal Then
          Dim decimalColumn As SalColumnDecimal = CType(col, SalColumnDecimal)
          Dim value As SalDecimal = decimalColumn.NullableValue
          Return Not value.IsNull
        ElseIf TypeOf col Is SalColumnLong Then
          Dim longColumn As SalColumnLong = CType(col, SalColumnLong)
          Dim value As SalLong = longColumn.NullableValue
          Return Not value.IsNull
        ElseIf TypeOf col Is SalColumnString Then
          Dim stringColumn As SalColumnString = CType(col, SalColumnString)
          Return (Not stringColumn.NullableValue = String.Empty)
        End If

      End If

      Return False

    End Function

    ''' <summary>
    ''' Pasting is allowed whenever the selected column is editable; the clipboard contents are not
    ''' examined.
    ''' </summary>
    Public Function Can_Paste() As Boolean Implements ISalGrid.Can_Paste

      Dim currentCol As Integer = SelectedColumnIndex
      If currentCol = -1 Then
        Return False
      End If
      Dim col As SalColumn = m_SalColumnHandler(currentCol)

      Return col.Editable

    End Function

    ''' <summary>
    ''' Uses the same test as Can_Paste: a selected, editable column.
    ''' </summary>
    Public Function Can_Undo() As Boolean Implements ISalGrid.Can_Undo

      Dim currentCol As Integer = SelectedColumnIndex
      If currentCol = -1 Then
        Return False
      End If
      Dim col As SalColumn = m_SalColumnHandler(currentCol)

      Return col.Editable

    End Function

    ''' <summary>
    ''' Clearing goes through C_u_t, so the cleared value is also placed on the clipboard and the
    ''' same Can_Cut checks apply.
    ''' </summary>
    Public Function Cleared() As Boolean Implements ISalGrid.Cleared

      Return C_u_t()

    End Function

    ''' <summary>
    ''' Copies the current cell value even from read-only columns; returns True even when no column
    ''' is selected.
    ''' </summary>
    Public Function Copied() As Boolean Implements ISalGrid.Copied

      Dim currentCol As Integer = SelectedColumnIndex

      If currentCol <> -1 Then
        Dim col As SalColumn = m_SalColumnHandler(currentCol)
        Dim o As Object = col.CurrentCellValue
        Wpf.Emulation.Clipboard.SetDataObject(o)
      End If

      Return True

    End Function

    ''' <summary>
    ''' Reads the clipboard's text format and converts it with the column type's string constructor;
    ''' Can_Paste is not consulted here, and True is returned whether or not a value was written.
    ''' </summary>
    Public Function Pasted() As Boolean Implements ISalGrid.Pasted

      Dim currentCol As Integer = SelectedColumnIndex
      If currentCol <> -1 Then
        Dim col As SalColumn = m_SalColumnHandler(currentCol)
        Dim o As System.Windows.IDataObject = Wpf.Emulation.Clipboard.GetDataObject()
        ' Only the text format is used, so clipboard data placed by Copied is pasted back through
        ' its text form.
        Dim clipText As String = CStr(o.GetData(System.Windows.DataFormats.Text))
        If TypeOf col Is SalColumnDate Then
          Dim dateColumn As SalColumnDate = CType(col, SalColumnDate)
          Dim value As New SalDate(clipText)
          dateColumn.NullableValue = value
        ElseIf TypeOf col Is SalColumnDecimal Then
          Dim decimalColumn As SalColumnDecimal = CType(col, SalColumnDecimal)
          Dim value As New SalDecimal(clipText)
          decimalColumn.NullableValue = value
        ElseIf TypeOf col Is SalColumnLong Then
          Dim longColumn As SalColumnLong = CType(col, SalColumnLong)
          Dim value As New SalLong(clipText)
          longColumn.NullableValue = value
        ElseIf TypeOf col Is SalColumnString Then
          Dim stringColumn As SalColumnString = CType(col, SalColumnString)
          stringColumn.NullableValue = clipText
        End If
      End If

      Return True

    End Function

    ''' <summary>
    ''' The body is empty, so the result is the Boolean default False and nothing is restored.
    ''' </summary>
    Public Function Undone() As Boolean Implements ISalGrid.Undone

    End Function

#End Region

#Region "Summary Bar"

    ''' <summary>
    ''' colIdx is 1-based, while m_SalColumnHandler is 0-based: with 5 columns, colIdx 3 configures
    ''' m_SalColumnHandler(2), and 0 or 6 return False with no change.
    ''' </summary>
    Public Function SetSummaryColumn(colIdx As Long, fcnType As Long) As Boolean Implements ISalGrid.SetSummaryColumn

      If colIdx > 0 AndAlso colIdx <= Columns.Count Then
        Dim col As SalColumn = m_SalColumnHandler(CInt(colIdx - 1))
        col.SetAggregateFunction(fcnType)
        Return True
      Else
        Return False
      End If

    End Function

    ''' <summary>
    ''' Uses the same 1-based range check and index shift as SetSummaryColumn.
    ''' </summary>
    Public Function SetSummaryColumnLabel(colIdx As Long, label As String) As Boolean Implements ISalGrid.SetSummaryColumnLabel
      If colIdx > 0 AndAlso colIdx <= Columns.Count Then
        Dim col As SalColumn = m_SalColumnHandler(CInt(colIdx - 1))
        col.SetAggregateLabel(label)
        Return True
      Else
        Return False
      End If
    End Function

    ''' <summary>
    ''' Unlike the other two summary setters, the result comes from the column's SetSummaryValue, so
    ''' an in-range call can still return False.
    ''' </summary>
    Public Function SetSummaryColumnValue(colIdx As Long, newValue As String) As Boolean Implements ISalGrid.SetSummaryColumnValue

      If colIdx > 0 AndAlso colIdx <= Columns.Count Then
        Dim col As SalColumn = m_SalColumnHandler(CInt(colIdx - 1))
        Return col.SetSummaryValue(newValue)
      Else
        Return False
      End If

    End Function

    ''' <summary>
    ''' Visits every handler from index 0 to the upper bound of m_SalColumnHandler, but only those
    ''' whose m_MySalColumn is a TextColumn have their aggregate reinstated.
    ''' </summary>
    Public Function SummaryBarRefresh() As Boolean Implements ISalGrid.SummaryBarRefresh

      For i As Integer = 0 To UBound(m_SalColumnHandler)
        If TypeOf (m_SalColumnHandler(i).m_MySalColumn) Is TextColumn Then
          m_SalColumnHandler(i).ReinstateAggregate()
        End If
      Next

      Return True

    End Function

#End Region

#Region "UseSummaryRow"

    ''' <summary>
    ''' The summary row maps to the base grid's column footers, so turning it off hides every
    ''' footer.
    ''' </summary>
    Public Function UseSummaryRow(turnOn As Boolean) As Boolean Implements ISalGrid.UseSummaryRow
      MyBase.ShowColumnFooters = turnOn
      Return True
    End Function

#End Region

#Region "AnyRows"

    ''' <summary>
    ''' Returns true if any row(s) match flags.  
    ''' </summary>
    ''' <param name="intFlagsOn"></param>
    ''' <param name="intFlagsOff"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' 1) If no flags handed in, the method will return true if any rows exist
    ''' 2) It is possible for RowsHasFlag(.. flags) and RowDoesntHaveFlags(.. flags) on the same row. 
    '''    i.e. row contains other flags.
    ''' </remarks>
    Public Function AnyRows(intFlagsOn As Long, intFlagsOff As Long) As Boolean Implements ISalGrid.AnyRows

      ' For example, intFlagsOn 4 with intFlagsOff 0 returns True at the first row where
      ' RowHasFlags(row, 4) holds and skips the rest; a grid with no rows always returns False.
      Dim bRetVal As Boolean = False
      Dim intIndex As Long
      Dim lngRowCount As Long = RowCount

      ' No flags handed in
      If intFlagsOn = 0 AndAlso intFlagsOff = 0 Then
        If lngRowCount > 0 Then
          bRetVal = True
        End If
      Else

        ' Only an off-mask is given, so a match is any row that RowDoesNotHaveFlags accepts.
        If intFlagsOn = 0 Then
          For intIndex = 0 To lngRowCount - 1
            If Me.RowDoesNotHaveFlags(intIndex, intFlagsOff) Then
              bRetVal = True
              Exit For
            End If
          Next
        ElseIf intFlagsOff = 0 Then
          For intIndex = 0 To lngRowCount - 1
            If Me.RowHasFlags(CInt(intIndex), intFlagsOn) Then
              bRetVal = True
              Exit For
            End If
          Next
        Else
          ' With both masks given, a row must pass both tests at the same time; passing them on
          ' different rows is not enough.
          For intIndex = 0 To RowCount - 1
            If Me.RowDoesNotHaveFlags(intIndex, intFlagsOff) AndAlso Me.RowHasFlags(CInt(intIndex), intFlagsOn) Then
              bRetVal = True
              Exit For
            End If
          Next
        End If
      End If

      Return bRetVal

    End Function

#End Region

#Region "VisTblAllRows"

    ''' <summary>
    ''' Unlike AnyRows, a zero intFlagsOn returns False even when rows exist, and rows are matched
    ''' with RowHasAllFlags, so every bit of the on-mask must be present.
    ''' </summary>
    Public Function VisTblAllRows(intFlagsOn As Long, intFlagsOff As Long) As Boolean Implements ISalGrid.VisTblAllRows

      Dim bRetVal As Boolean
      Dim intIndex As Integer
      Dim intRowCount As Integer = RowCount

      If intFlagsOn = 0 Then
        bRetVal = False
      ElseIf intFlagsOff = 0 Then
        ' The first row that qualifies ends the scan; when none do, bRetVal keeps its default
        ' False.
        For intIndex = 0 To intRowCount - 1
          If RowHasAllFlags(intIndex, intFlagsOn) Then
            bRetVal = True
            Exit For
          End If
        Next
      Else
        For intIndex = 0 To RowCount - 1
          If RowDoesNotHaveFlags(intIndex, intFlagsOff) AndAlso RowHasAllFlags(intIndex, intFlagsOn) Then
            bRetVal = True
            Exit For
          End If
        Next
      End If

      Return bRetVal

    End Function

#End Region

#Region "ClearSelection"

    ''' <summary>
    ''' Clears the grid's SelectedItems and then removes flag value 2 from every row that has it, so
    ''' both selection records are reset together.
    ''' </summary>
    Public Function ClearSelection() As Boolean Implements ISalGrid.ClearSelection

      SelectedItems.Clear()

      For intSelectRow As Integer = 0 To RowCount - 1

        If RowHasFlags(intSelectRow, 2) Then
          ClearRowFlags(intSelectRow, 2)
        End If

      Next

      Return True

    End Function

#End Region

#Region "Draw Method"

    ''' <summary>
    ''' The body is empty, so g is not drawn on and bPrintingSucceeded keeps the value the caller
    ''' passed in.
    ''' </summary>
    Friend Sub DrawGrid(p As System.Drawing.Point, ByRef g As System.Drawing.Graphics, formToPrint As ISalTopLevelWindow, ByRef bPrintingSucceeded As Boolean)

    End Sub

#End Region

#Region "ISalGrid Properties"

    ''' <summary>
    ''' Exposes CurrentColumnIdx unchanged, under the shorter name Col for use inside the assembly.
    ''' </summary>
    Friend ReadOnly Property Col() As Integer
      Get
        Return CurrentColumnIdx
      End Get
    End Property

#End Region

  End Class

End Namespace
