' Static helper functions that take window-style handles (ISalWindow) and plain values and forward
' them to the WPF emulation controls, forms and application resources. Most functions check the
' handle's runtime type first. On a mismatch they log a warning through SalTrace and return a
' failure value (False, 0 or Nothing); otherwise they cast and call the control's own method,
' passing its result back. The functions cover toolbars, field selection, menu pictures, form
' docking, ActiveX hosts, resource dictionaries and drag-and-drop, which reads and sets shared
' state held in SalWindows. The class's only state of its own is a numbering registry:
' CreateWindowID keeps a counter and two dictionaries that map windows to numbers and back.
Imports System
Imports System.IO
Imports System.Collections
Imports System.Drawing
Imports System.Windows.Threading
Imports System.Windows.Input
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Windows
Imports Elmerio.TD.Runtime.Automation

Namespace Flat
Partial Public NotInheritable Class SalWin

    ''' <summary>
    ''' Last number handed out by CreateWindowID; it is incremented before use, so the first
    ''' registered window gets 1.
    ''' </summary>
    Friend Shared nextIControlId As Long = 0
    ''' <summary>
    ''' Looks up a window from the number CreateWindowID assigned to it; kept alongside
    ''' iControlToNumber, the reverse map.
    ''' </summary>
    Friend Shared numberToIControl As IDictionary(Of Long, ISalWindow) = New Dictionary(Of Long, ISalWindow)()
    ''' <summary>
    ''' Looks up the number assigned to a window; CreateWindowID writes this map and
    ''' numberToIControl together.
    ''' </summary>
    Friend Shared iControlToNumber As IDictionary(Of ISalWindow, Long) = New Dictionary(Of ISalWindow, Long)()

    ''' <summary>
    ''' A private constructor stops instances from being created, so every member is reached through
    ''' the class itself.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function SalMapEnterToTab(bState As Boolean) As Boolean
        ' MapEnterToTab is set on the Form emulation type itself rather than on one form instance;
        ' the function reports True whatever the state.
        Wpf.Emulation.Form.MapEnterToTab = bState
        Return True
    End Function

    Public Shared Function SalAppEnable() As Boolean
        SalManagedForm.AppEnable()
        Return True
    End Function

    ''' <summary>
    ''' Returns the same toolbar object that was passed in once it has been attached to the form.
    ''' Nothing comes back on every rejected argument and on any exception, which is logged at Error
    ''' level rather than thrown.
    ''' </summary>
    Public Shared Function SalCreateToolbar(newTB As SalNamedToolbar, hWnd As ISalWindow, startPosition As Long, xPos As Long, yPos As Long) As ISalWindow
        Try
            If hWnd Is Nothing Then
                SalSystem.SalTrace.WriteLine("Static_SalWin", "SalCreateToolbar", "parent window is null", TraceLevel.Warning)
                Return Nothing
            End If
            ' The parent must be a SalManagedForm, because CreateToolbar takes the form type
            ' rather than a general window.
            If Not TypeOf hWnd Is SalManagedForm Then
                SalSystem.SalTrace.WriteLine("Static_SalWin", "SalCreateToolbar", "parent window is not a form", TraceLevel.Warning)
                Return Nothing
            End If
            If newTB Is Nothing Then
                SalSystem.SalTrace.WriteLine("Static_SalWin", "SalCreateToolbar", "named toolbar is null", TraceLevel.Warning)
                Return Nothing
            End If

            SalNamedToolbar.CreateToolbar(newTB, CType(hWnd, SalManagedForm), startPosition, xPos, yPos)
            Return newTB
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("Static_SalWin", "SalCreateToolbar", "Exception occurred: " & ex.Message, TraceLevel.Error)
        End Try

        Return Nothing
    End Function

    Public Shared Function SalFieldSetSelect(hWndFld As ISalWindow, startPos As Long, endPos As Long) As Boolean
        Try
            If hWndFld Is Nothing Then
                SalSystem.SalTrace.WriteLine("Static_SalWin", "SalFieldSetSelect", "source is null", TraceLevel.Warning)
                Return False
            End If
            ' Only text boxes, combo boxes and rich text boxes get past this check; the cast to
            ' ISalField below relies on all three implementing it.
            If Not (TypeOf hWndFld Is SalTextBox OrElse TypeOf hWndFld Is SalComboBox OrElse TypeOf hWndFld Is SalRichTextBox) Then
                SalSystem.SalTrace.WriteLine("Static_SalWin", "SalFieldSetSelect", "source is not a supported field control", TraceLevel.Warning)
                Return False
            End If
            ' The result of SetSelect is returned unchanged, so the control decides how the start
            ' and end positions are interpreted.
            Return CType(hWndFld, ISalField).SetSelect(startPos, endPos)
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("Static_SalWin", "SalTreeReset", "Exception occurred: " & ex.Message, TraceLevel.Error)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Moves a merged resource dictionary to the end of the application's MergedDictionaries. In
    ''' WPF the dictionary added last is searched first, so its keys then take priority over
    ''' same-named keys in the others.
    ''' </summary>
    Public Shared Function SalDictionaryPromote(resFileName As String) As Boolean
        Dim foundResource As Global.System.Windows.ResourceDictionary = Nothing
        Try
            For Each item As Global.System.Windows.ResourceDictionary In Global.System.Windows.Application.Current.Resources.MergedDictionaries
                ' The Source string is compared case-insensitively with the requested name, and
                ' the first match wins. Dictionaries without a Source are skipped. If resFileName
                ' is Nothing and some dictionary has a Source, ToUpper throws, and the catch below
                ' turns that into False.
                If item.Source IsNot Nothing AndAlso item.Source.OriginalString.ToUpper = resFileName.ToUpper Then
                    foundResource = item
                    Exit For
                End If
            Next

            If foundResource IsNot Nothing Then
                ' The dictionary is removed before it is added again so that it appears only once,
                ' now in the last position.
                Global.System.Windows.Application.Current.Resources.MergedDictionaries.Remove(foundResource)
                Global.System.Windows.Application.Current.Resources.MergedDictionaries.Add(foundResource)

                Return True
            End If
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("Static_SalWin", "SalDictionaryPromote", "Exception occurred: " & ex.Message, TraceLevel.Error)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Looks a key up in the application resources and succeeds only when the stored value is a
    ''' String.
    ''' </summary>
    Public Shared Function SalDictionaryLookupString(key As String, ByRef value As String) As Boolean
        ' The output is cleared before anything else, so every False return leaves value empty
        ' rather than holding an earlier string.
        value = String.Empty
        Try
            If Global.System.Windows.Application.Current.Resources.Contains(key) Then
                Dim obj As Object = Global.System.Windows.Application.Current.Resources(key)
                If TypeOf obj Is String Then
                    value = CType(obj, String)
                    Return True
                End If
            End If
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("Static_SalWin", "SalDictionaryLookupString", "Exception occurred: " & ex.Message, TraceLevel.Error)
            Return False
        End Try

        Return False
    End Function

    Public Shared Function SalTreeReset(hWnd As ISalWindow, resetAll As Boolean) As Boolean
        Try
            If hWnd Is Nothing Then
                SalSystem.SalTrace.WriteLine("Static_SalWin", "SalTreeReset", "source is null", TraceLevel.Warning)
                Return False
            End If
            If Not TypeOf hWnd Is SalTreeControl Then
                SalSystem.SalTrace.WriteLine("Static_SalWin", "SalTreeReset", "source is not a Tree Control", TraceLevel.Warning)
                Return False
            End If
            Return CType(hWnd, SalTreeControl).Reset(resetAll)
        Catch ex As Exception
            SalSystem.SalTrace.WriteLine("Static_SalWin", "SalTreeReset", "Exception occurred: " & ex.Message, TraceLevel.Error)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Returns 0 when any argument is missing or of the wrong type. This function has no Try block,
    ''' so exceptions thrown by the form's InsertPictureInMenu reach the caller.
    ''' </summary>
    Public Shared Function InsertPictureInMenu(form As Object, menu As Object, position As Long, bitMap As Object, selectedBitMap As Object, title As String) As Long
        If form Is Nothing Then
            SalSystem.SalTrace.WriteLine("Static_Sal", "InsertPictureInMenu", "form is null", TraceLevel.Warning)
            Return 0
        ElseIf Not TypeOf form Is SalManagedForm Then
            SalSystem.SalTrace.WriteLine("Static_Sal", "InsertPictureInMenu", "form is not a Form", TraceLevel.Warning)
            Return 0
        End If

        If menu Is Nothing Then
            SalSystem.SalTrace.WriteLine("Static_Sal", "InsertPictureInMenu", "menu is null", TraceLevel.Warning)
            Return 0
        ElseIf Not TypeOf menu Is Global.System.Windows.Controls.MenuItem Then
            SalSystem.SalTrace.WriteLine("Static_Sal", "InsertPictureInMenu", "menu is not a Menu", TraceLevel.Warning)
            Return 0
        End If

        If bitMap Is Nothing Then
            SalSystem.SalTrace.WriteLine("Static_Sal", "InsertPictureInMenu", "bitmap is null", TraceLevel.Warning)
            Return 0
        ElseIf Not TypeOf bitMap Is Bitmap Then
            SalSystem.SalTrace.WriteLine("Static_Sal", "InsertPictureInMenu", "bitmap is not a Bitmap", TraceLevel.Warning)
            Return 0
        End If

        If selectedBitMap Is Nothing Then
            SalSystem.SalTrace.WriteLine("Static_Sal", "InsertPictureInMenu", "bitmap is null", TraceLevel.Warning)
            Return 0
        ElseIf Not TypeOf selectedBitMap Is Bitmap Then
            SalSystem.SalTrace.WriteLine("Static_Sal", "InsertPictureInMenu", "selectedBitMap is not a Bitmap", TraceLevel.Warning)
            Return 0
        End If

        Dim theForm As SalManagedForm = CType(form, SalManagedForm)
        Return theForm.InsertPictureInMenu(CType(menu, Global.System.Windows.Controls.MenuItem), position, CType(bitMap, Bitmap), CType(selectedBitMap, Bitmap), title)
    End Function

    Public Shared Function SalAppDisable() As Boolean
        SalManagedForm.AppDisable()
        Return True
    End Function

    ''' <summary>
    ''' Works only for forms and top-level grids whose owner allows child docking. When it returns
    ''' False, slide keeps whatever value the caller passed in.
    ''' </summary>
    Public Shared Function SalDlgGetDockSlide(hWnd As ISalWindow, ByRef slide As Boolean) As Boolean
        If TypeOf hWnd Is SalForm Or TypeOf hWnd Is SalTopLevelGrid Then
            Dim dockable As SalManagedForm = CType(hWnd, SalManagedForm)
            ' The owner's AllowChildDocking setting decides the outcome, so a form whose owner
            ' disallows docking reports failure even though it has a DockSlide value.
            If Not CType(dockable.Owner, SalManagedForm).AllowChildDocking Then Return False
            slide = dockable.DockSlide
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Uses the same rules as SalDlgGetDockSlide: the handle must be a form or top-level grid, and
    ''' its owner must allow child docking before DockSlide is changed.
    ''' </summary>
    Public Shared Function SalDlgSetDockSlide(hWnd As ISalWindow, slide As Boolean) As Boolean
        If TypeOf hWnd Is SalForm Or TypeOf hWnd Is SalTopLevelGrid Then
            Dim dockable As SalManagedForm = CType(hWnd, SalManagedForm)
            If Not CType(dockable.Owner, SalManagedForm).AllowChildDocking Then Return False
            dockable.DockSlide = slide
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Docks the source form into the destination form as a tab at the given position; both handles
    ''' must be Wpf.Emulation.Form instances.
    ''' </summary>
    Public Shared Function SalDlgSetDockTabAt(hWndSrc As ISalWindow, hWndDst As ISalWindow, nPos As Long) As Boolean
        If hWndSrc Is Nothing Then
            SalSystem.SalTrace.WriteLine("Static_Sal", "SalDlgSetDockTabAt", "source is null", TraceLevel.Warning)
            Return False
        End If
        If Not TypeOf hWndSrc Is Wpf.Emulation.Form Then
            SalSystem.SalTrace.WriteLine("Static_Sal", "SalDlgSetDockTabAt", "source is not a form", TraceLevel.Warning)
            Return False
        End If

        If hWndDst Is Nothing Then
            SalSystem.SalTrace.WriteLine("Static_Sal", "SalDlgSetDockTabAt", "destination is null", TraceLevel.Warning)
            Return False
        End If
        If Not TypeOf hWndDst Is Wpf.Emulation.Form Then
            SalSystem.SalTrace.WriteLine("Static_Sal", "SalDlgSetDockTabAt", "destination is not a form", TraceLevel.Warning)
            Return False
        End If

        ' CInt narrows the Long position to Integer and throws OverflowException for values
        ' outside the Integer range; nothing here catches it.
        Return CType(hWndDst, Wpf.Emulation.Form).SetDockTabAt(CType(hWndSrc, Wpf.Emulation.Form), CInt(nPos))
    End Function

    ''' <summary>
    ''' The extended style argument is not read; the call forwards both handles to
    ''' SalDlgSetDockTabAt with position -1.
    ''' </summary>
    Public Shared Function SalDlgSetDockStatusEx(hWndSrc As ISalWindow, hWndDst As ISalWindow, uDockExtStyle As Long) As Boolean
        Return SalDlgSetDockTabAt(hWndSrc, hWndDst, -1)
    End Function

    ''' <summary>
    ''' Validates the handle as a form and passes the file name straight to the form, which returns
    ''' the result.
    ''' </summary>
    Public Shared Function SalDlgApplyDockState(hWnd As Windows.ISalWindow, file As String) As Boolean
        If hWnd Is Nothing Then
            SalSystem.SalTrace.WriteLine("Static_Sal", "SalDlgApplyDockState", "hWnd is null", TraceLevel.Warning)
            Return False
        End If
        If Not TypeOf hWnd Is Wpf.Emulation.Form Then
            SalSystem.SalTrace.WriteLine("Static_Sal", "SalDlgApplyDockState", "hWnd is not a form", TraceLevel.Warning)
            Return False
        End If

        Return CType(hWnd, Wpf.Emulation.Form).ApplyDockState(file)
    End Function

    ''' <summary>
    ''' Mirrors SalDlgApplyDockState, but asks the form to write its dock state to the file instead
    ''' of applying it.
    ''' </summary>
    Public Shared Function SalDlgWriteDockState(hWnd As Windows.ISalWindow, file As String) As Boolean
        If hWnd Is Nothing Then
            SalSystem.SalTrace.WriteLine("Static_Sal", "SalDlgApplyDockState", "hWnd is null", TraceLevel.Warning)
            Return False
        End If
        If Not TypeOf hWnd Is Wpf.Emulation.Form Then
            SalSystem.SalTrace.WriteLine("Static_Sal", "SalDlgApplyDockState", "hWnd is not a form", TraceLevel.Warning)
            Return False
        End If

        Return CType(hWnd, Wpf.Emulation.Form).WriteDockState(file)
    End Function


    ''' <summary>
    ''' Docks a SalForm inside its owner using an orientation code. If the owner or the form forbids
    ''' docking, the form is detached and shown floating instead, and the function still returns
    ''' False.
    ''' </summary>
    Public Shared Function SalDlgSetDockStatus(hWnd As ISalWindow, nOrientation As Long) As Boolean

        If TypeOf hWnd Is SalForm Then
            Dim theForm As Wpf.Emulation.Form = CType(hWnd, Wpf.Emulation.Form)
            ' A form without an owner has nothing to dock into, so it is rejected before the
            ' docking permissions are read.
            If theForm.Owner Is Nothing Then Return False

            ' Docking needs both sides to agree: the owner must accept child docking, and the form
            ' must allow docking to its parent.
            If Not theForm.Owner.AllowChildDocking OrElse Not theForm.AllowDockToParent Then
                Dim wasEmbedded As Boolean = theForm.IsEmbedded

                If wasEmbedded Then
                    ' Explicitly remove the form from the owning form's canvas so
                    ' that it can be free-floating
                    theForm.Owner.FormCanvas.Children.Remove(theForm)
                    ' TopLevel is set only after the form has left the owner's canvas, and
                    ' IsEmbedded is cleared so later calls see the form as floating.
                    theForm.TopLevel = True
                    theForm.IsEmbedded = False
                End If

                ' Show runs whether or not the form was embedded, so a floating form is made
                ' visible either way.
                theForm.Show()
                Return False

            End If

            ' The Long orientation is narrowed to Integer and converted by the form. A code that
            ' maps to DockStyle.None is treated as a failure and leaves the current DockStyle in
            ' place.
            Dim style As Wpf.Emulation.DockStyle = theForm.ConvertToDockStyle(CType(nOrientation, Integer))
            If style <> Wpf.Emulation.DockStyle.None Then

                theForm.DockStyle = style
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Reports the dock orientation of a form, top-level grid or toolbar as a number, using the
    ''' reverse of the DockStyle-to-code mapping below.
    ''' </summary>
    Public Shared Function SalDlgGetDockStatus(hWnd As Windows.ISalWindow, ByRef nOrientation As Long) As Boolean
        Dim style As Wpf.Emulation.DockStyle

        If TypeOf hWnd Is SalForm Or TypeOf hWnd Is SalTopLevelGrid Then
            Dim theForm As SalManagedForm = CType(hWnd, SalManagedForm)
            style = theForm.DockStyle
        ElseIf TypeOf hWnd Is SalToolbar Then
            style = CType(hWnd, SalToolbar).DockStyle
        Else
            Return False
        End If

        ' Each side gets its own bit: Left 1, Top 2, Right 4, Bottom 8, Fill 16 and None 0. For
        ' example, a form docked to the top returns True with nOrientation 2. A DockStyle outside
        ' these six leaves nOrientation untouched but still returns True.
        Select Case style
            Case Wpf.Emulation.DockStyle.Left              'DW_DOCK_LEFT
                nOrientation = 1
            Case Wpf.Emulation.DockStyle.Top               'DW_DOCK_TOP
                nOrientation = 2
            Case Wpf.Emulation.DockStyle.Right             'DW_DOCK_RIGHT
                nOrientation = 4
            Case Wpf.Emulation.DockStyle.Bottom            'DW_DOCK_BOTTOM
                nOrientation = 8
            Case Wpf.Emulation.DockStyle.Fill               'DW_DOCK_FLOAT
                nOrientation = 16
            Case Wpf.Emulation.DockStyle.None                'DW_DOCK_NONE
                nOrientation = 0
        End Select

        Return True
    End Function

    ''' <summary>
    ''' Docks a named toolbar using an orientation code plus a position. The function returns True
    ''' once Dock has been called, without checking any result from it.
    ''' </summary>
    Public Shared Function SalTBSetDockStatus(hWnd As ISalWindow, nOrientation As Long, xPos As Long, yPos As Long) As Boolean
        If hWnd Is Nothing Then
            SalSystem.SalTrace.WriteLine("Static_SalWin", "SalDlgSetDockStatus", "Window handle is null", TraceLevel.Warning)
            Return False
        End If
        If Not TypeOf hWnd Is SalNamedToolbar Then
            SalSystem.SalTrace.WriteLine("Static_SalWin", "SalDlgSetDockStatus", "Window handle is not a Named Toolbar", TraceLevel.Warning)
            Return False
        End If

        ' The Long coordinates widen implicitly to Double to build the WPF Point.
        CType(hWnd, SalNamedToolbar).Dock(nOrientation, New Global.System.Windows.Point(xPos, yPos))
        Return True
    End Function
    ''' <summary>
    ''' Reads a numeric page value from a form or top-level grid: 1 gives the page width, 2 the page
    ''' height and 3 the page count.
    ''' </summary>
    Public Shared Function SalFormGetParmNum(hWnd As Windows.ISalWindow, nParm As Long, ByRef nValue As SalDecimal) As Boolean
        If TypeOf hWnd Is SalForm Or TypeOf hWnd Is SalTopLevelGrid Then
            Dim theForm As SalManagedForm = CType(hWnd, SalManagedForm)

            Select Case nParm
                Case 1
                    nValue = theForm.PageWidth
                Case 2
                    nValue = theForm.PageHeight
                Case 3
                    nValue = theForm.PageCount
                Case Else
                    ' An unknown parameter number returns False and leaves nValue as the caller
                    ' passed it.
                    Return False
            End Select
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' The return type is Long, so each "Return Nothing" below hands back 0 rather than a null
    ''' reference.
    ''' </summary>
    Public Shared Function SalGetActiveRibbonPage(hWnd As Windows.ISalWindow) As Long
        If hWnd Is Nothing Then
            SalSystem.SalTrace.WriteLine("Static_SalWin", "SalGetActiveRibbonPage", "Window handle is null", TraceLevel.Warning)
            Return Nothing
        End If
        ' Any top-level window interface is accepted here, not only SalManagedForm.
        If Not TypeOf hWnd Is ISalTopLevelWindow Then
            SalSystem.SalTrace.WriteLine("Static_SalWin", "SalGetActiveRibbonPage", "Window handle is not a form", TraceLevel.Warning)
            Return Nothing
        End If

        Return CType(hWnd, ISalTopLevelWindow).GetActiveRibbonPage()
    End Function

    ''' <summary>
    ''' Converts a boxed System.Drawing.Rectangle into inclusive edge coordinates, so the right and
    ''' bottom values name the last pixel inside the rectangle.
    ''' </summary>
    Public Shared Function SalPrtExtractRect(nMyIParam As Object, ByRef nLeft As Long, ByRef nTop As Long, ByRef nRight As Long, ByRef nBottom As Long) As Boolean
        If nMyIParam Is Nothing Then
            SalSystem.SalTrace.WriteLine("Static_Sal", "SalPrtExtractRect", "nMyIParam is null", TraceLevel.Warning)
            Return False
        End If
        If Not TypeOf nMyIParam Is Rectangle Then
            SalSystem.SalTrace.WriteLine("Static_Sal", "SalPrtExtractRect", "nMyIParam is not a Rectangle", TraceLevel.Warning)
            Return False
        End If

        Dim rect As Rectangle = If(nMyIParam Is Nothing, Nothing, CType(nMyIParam, Rectangle))
        nLeft = rect.Left
        nTop = rect.Top
        ' Widening to Long before adding keeps the sum out of Integer overflow. For example, Left
        ' 10 and Width 100 give nRight 109, and Top 20 and Height 50 give nBottom 69.
        nRight = CLng(rect.Left) + rect.Width - 1
        nBottom = CLng(rect.Top) + rect.Height - 1
        Return True
    End Function

    Public Shared Function SalThemeGet() As Long
        Return Wpf.Emulation.Application.ThemeNumber
    End Function

    Public Shared Function SalActiveXClose(hWndCtrl As ISalWindow, bSave As Boolean) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' The string argument is stored as the host's ProgID. Any exception while setting it is
    ''' swallowed, and the function returns False.
    ''' </summary>
    Public Shared Function SalActiveXCreate(hWndCtrl As ISalWindow, strBytes As String) As Boolean
        Try
            If hWndCtrl Is Nothing Then
                SalSystem.SalTrace.WriteLine("Static_Sal", "SalActiveXCreate", "hWndCtrl is null", TraceLevel.Warning)
                Return False
            End If
            If Not TypeOf hWndCtrl Is SalAxHost Then
                SalSystem.SalTrace.WriteLine("Static_Sal", "SalActiveXCreate", "hWndCtrl is not a SalAxHost", TraceLevel.Warning)
                Return False
            End If

            CType(hWndCtrl, SalAxHost).ProgID = strBytes
            Return True
        Catch

        End Try

        Return False
    End Function

    Public Shared Function SalActiveXCreateFromFile(hwndCntrCtrl As ISalWindow, strFile As String) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' The result of LoadProxyClass is returned unchanged, and exceptions are not caught here.
    ''' </summary>
    Public Shared Function SalActiveXGetObject(hWndCtrl As ISalWindow, comObj As SalComProxyClass) As Boolean
        If hWndCtrl Is Nothing Then
            SalSystem.SalTrace.WriteLine("Static_Sal", "SalActiveXGetObject", "hWndCtrl is null", TraceLevel.Warning)
            Return False
        End If
        If Not TypeOf hWndCtrl Is SalAxHost Then
            SalSystem.SalTrace.WriteLine("Static_Sal", "SalActiveXGetObject", "hWndCtrl is not a SalAxHost", TraceLevel.Warning)
            Return False
        End If

        Return CType(hWndCtrl, SalAxHost).LoadProxyClass(comObj)
    End Function

    Public Shared Function SalActiveXDoVerb(hWndCtrl As ISalWindow, nVerb As SalDecimal, bSize As Boolean) As Boolean
        If hWndCtrl Is Nothing Then
            SalSystem.SalTrace.WriteLine("Static_Sal", "SalActiveXGetObject", "hWndCtrl is null", TraceLevel.Warning)
            Return False
        End If
        If Not TypeOf hWndCtrl Is SalAxHost Then
            SalSystem.SalTrace.WriteLine("Static_Sal", "SalActiveXGetObject", "hWndCtrl is not a SalAxHost", TraceLevel.Warning)
            Return False
        End If

        Try
            ' The SalDecimal is boxed and passed to Convert.ToInt32 for the verb number. A failed
            ' conversion or an exception from DoVerb results in False.
            CType(hWndCtrl, SalAxHost).DoVerb(Convert.ToInt32(CObj(nVerb)))
            Return True
        Catch

        End Try

        Return False
    End Function

    Public Shared Function SalActiveXGetProgID(hWndCtrl As ISalWindow, ByRef strProgId As String) As Boolean
        If hWndCtrl Is Nothing Then
            SalSystem.SalTrace.WriteLine("Static_Sal", "SalActiveXGetObject", "hWndCtrl is null", TraceLevel.Warning)
            Return False
        End If
        If Not TypeOf hWndCtrl Is SalAxHost Then
            SalSystem.SalTrace.WriteLine("Static_Sal", "SalActiveXGetObject", "hWndCtrl is not a SalAxHost", TraceLevel.Warning)
            Return False
        End If

        Try
            ' Reading ProgID sits inside a Try, so an exception from the host gives False and
            ' leaves strProgId unchanged.
            strProgId = CType(hWndCtrl, SalAxHost).ProgID
            Return True
        Catch

        End Try

        Return False
    End Function

    ''' <summary>
    ''' Copies the shared dragFiles list into the caller's array and returns the number of files.
    ''' When no files are held, the array ends up cleared and the result is 0.
    ''' </summary>
    Public Shared Function SalDropFilesQueryFiles(hwndCntrCtrl As ISalWindow, files As SalArray(Of String)) As Long

        ' Clearing first removes entries left over from a longer earlier list, so only indices 0
        ' to count-1 hold current files.
        files.Clear()
        For i As Integer = 0 To SalWindows.dragFiles.Length - 1
            files(i) = SalWindows.dragFiles(i)
        Next

        Return SalWindows.dragFiles.Length
    End Function

    Public Shared Function SalDragDropDisableDrop() As Boolean
        ' Drag-and-drop enabling is a single shared setting in SalWindows, not tied to any one
        ' window.
        SalWindows.SetDragDropEnabled(False)
        Return True
    End Function

    Public Shared Function SalDragDropEnableDrop() As Boolean
        SalWindows.SetDragDropEnabled(True)
        Return True
    End Function

    Public Shared Function SalDragDropGetSource(ByRef hWndSource As ISalWindow, ByRef nX As Long, ByRef nY As Long) As Boolean
        ' GetDragSource fills all three ByRef values. Success is judged only by whether a source
        ' window came back, not by the coordinates.
        SalWindows.GetDragSource(hWndSource, nX, nY)
        Return hWndSource IsNot Nothing
    End Function

    Public Shared Function SalDragDropTarget(hWndSource As ISalWindow, nX As Long, nY As Long) As Boolean
        SalWindows.GetDropSite(hWndSource, nX, nY)
    End Function

    Public Shared Function SalDragDropStart(hWndSource As ISalWindow) As Boolean
        ' Starts a drag with the given window as its source, using SalWindows' shared state; the
        ' result is True whatever happens.
        SalWindows.DragDropStart(hWndSource)
        Return True
    End Function

    Public Shared Function SalDragDropStop() As Boolean
        ' Marks the current drag as stopped in SalWindows' shared state and always reports True.
        SalWindows.SetDragDropStopped(True)
        Return True
    End Function

    Public Shared Function SalOutlineItemSetPropertyBuffer(arg0 As Long, arg1 As Long, arg2 As String, arg3 As String, arg4 As Long) As Boolean

    End Function

    Public Shared Function SalOutlineLoadSuppressIncludes(arg0 As String, arg1 As Boolean) As Long

    End Function

    ''' <summary>
    ''' Gives a window the next number and records the pairing in both dictionaries, so lookups work
    ''' in either direction. If the same window is registered twice, it gets a new number; its old
    ''' number still maps to it in numberToIControl, while iControlToNumber keeps only the newest.
    ''' </summary>
    Public Shared Function CreateWindowID(hWnd As ISalWindow) As Long
        nextIControlId += 1
        iControlToNumber(hWnd) = nextIControlId
        numberToIControl(nextIControlId) = hWnd
        Return nextIControlId
    End Function

End Class
End Namespace
