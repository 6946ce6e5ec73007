' Implements the ISalList operations of VisListBox for picture, color, radio-button and checkbox
' lists, and is compiled only when TARGET_DB is neither INFORMIX nor SNC. The stored behavior
' type, set through BehaviorType, decides which picture, color and radio methods accept a call;
' those methods compare it first and return -1 when the list is of another kind. Integer picture
' overloads resolve resource numbers through SalResource and pass the resulting objects to the
' Object overloads, which build VisListItem entries. Populate refills the list from a SQL
' statement, adding one tab-joined row per fetch. Most failures are caught, traced through
' SalTrace and reported as -1, 0 or False rather than thrown.
#If TARGET_DB <> "INFORMIX" And TARGET_DB <> "SNC" Then

Imports System.Drawing
Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows

  Partial Public Class VisListBox
    Inherits Runtime.Wpf.Emulation.ListBox
    Implements ISalList, IMessageable

#Region " VisListBox variables"

    ''' <summary>
    ''' Kind of list this box behaves as; every picture, color and radio method below compares it
    ''' before touching Items, so it must be set before items are added.
    ''' </summary>
    Private mBehaviorType As VisListType
#End Region

    ''' <summary>
    ''' The VisListType number, as the compiled program sets it for its list box class.
    ''' </summary>
    Public Property BehaviorType() As Integer
        Get
            ' The enum value widens back to its Integer number.
            Return mBehaviorType
        End Get
        Set(ByVal value As Integer)
            ' CType to an enum does not range-check, so any Integer is stored as given; a number
            ' matching no VisListType member makes every type-checked method below return -1.
            mBehaviorType = CType(value, VisListType)
        End Set
    End Property

#Region " SAL equivalent declarations"
    ''' <summary>
    ''' SAL list style flag values that Set_Style accepts; LBS_NoAutoResize is also the value
    ''' VisListGetFlags returns for a selected item.
    ''' </summary>
    Public Const LBS_KillFocusFrameSelect As Long = &H400
    Public Const LBS_KillFocusNoSelect As Long = &H200
    Public Const LBS_SetWidthEachInsert As Long = &H1000
    Public Const LBS_ShowPicCenter As Long = &H20
    Public Const LBS_ShowSelectText As Long = &H10
    Public Const LBS_ShowSelectTextPicture As Long = &H4000
    Public Const LBS_NoAutoResize As Long = &H4000000
#End Region

    ''' <summary>
    ''' Reports the folder of the first selected item, read as a file path. For "C:\data\a.txt" it
    ''' returns "C:\data" and True. If that folder does not exist, the full item text is returned
    ''' with False. A bare name is read in the directory that Files last listed. If nothing is
    ''' selected or any step fails, the result is an empty path and False.
    ''' </summary>
    Public Function QueryFile(ByRef strPath As String) As Boolean Implements ISalList.QueryFile
      ' Every failure path, including no selection, leaves strPath empty and returns False.
      Try
        ' With nothing selected this indexer throws, which the general catch below turns into an
        ' empty path and False.
        Dim selectedItem As Object = SelectedItems(0)
        ' A selected item that is not a String raises InvalidCastException here, handled by the
        ' general catch.
        Dim fileName As String = CType(selectedItem, String)
        ' A Nothing m_FilesDir is treated as empty, so the item text is used alone; Path.Combine
        ' also returns the item text unchanged when that text is already rooted, e.g.
        ' "C:\data\a.txt" ignores the listed directory.
        Dim fileInfo As New IO.FileInfo(IO.Path.Combine(If(m_FilesDir, String.Empty), fileName))
        Dim directory As String = fileInfo.DirectoryName
        Dim dirInfo As New IO.DirectoryInfo(directory)
        If dirInfo.Exists Then
          strPath = directory
          Return True
        Else
          ' The raw item text is returned, not the combined path, so a caller gets back exactly
          ' what the list shows.
          strPath = fileName
          Return False
        End If
      Catch ex As System.Security.SecurityException
        SalTrace.WriteLine("VisListBox", "QueryFile", "The caller does not have the required permission.", TraceLevel.Warning)
        strPath = String.Empty
        Return False
      Catch ex As ArgumentNullException
        SalTrace.WriteLine("VisListBox", "QueryFile", "FileName is a null reference.", TraceLevel.Warning)
        strPath = String.Empty
        Return False
      Catch ex As Exception
        SalTrace.WriteLine("VisListBox", "QueryFile", "Exception occurred:  " & ex.Message, TraceLevel.Warning)
        strPath = String.Empty
        Return False
      End Try
    End Function

    ''' <summary>
    ''' The three short overloads fill in defaults (no context, no error exceptions) and all forward
    ''' to the four-argument form.
    ''' </summary>
    Function Populate(ByVal dbHandle As Database.SqlHandle, ByVal query As Database.SqlStatement) As Boolean Implements ISalList.Populate
      Return Populate(dbHandle, query, Nothing, False)
    End Function

    Function Populate(ByVal dbHandle As Database.SqlHandle, ByVal query As Database.SqlStatement, ByVal hContext As SalSystem.SalContext) As Boolean Implements ISalList.Populate
      Return Populate(dbHandle, query, hContext, False)
    End Function

    Function Populate(ByVal dbHandle As Database.SqlHandle, ByVal query As Database.SqlStatement, ByVal useErrException As Boolean) As Boolean Implements ISalList.Populate
      Return Populate(dbHandle, query, Nothing, useErrException)
    End Function

    ''' <summary>
    ''' Rows are fetched through dbHandle and each row's INTO values become one list entry, with
    ''' columns separated by tab characters.
    ''' </summary>
    Function Populate(ByVal dbHandle As Database.SqlHandle, ByVal query As Database.SqlStatement, ByVal hContext As SalSystem.SalContext, ByVal useErrException As Boolean) As Boolean Implements ISalList.Populate

      Dim firstCol As String = String.Empty
      Dim sResult As String = String.Empty
      Dim index As SalSystem.SalLong

      Try

        ' The list is emptied before the query runs, so a failed prepare or fetch leaves the list
        ' empty or holding only the rows added before the failure.
        Items.Clear()
        Dim curQuery As Database.SqlStatement
        Dim getIntos As Boolean

        ' A Nothing query means the statement already current on the handle is executed.
        If query Is Nothing Then
          curQuery = dbHandle.CurrentStatement
        Else
          curQuery = query
        End If
        ' PrepareAndExecute's result gates fetching; False returns without adding any row.
        getIntos = dbHandle.PrepareAndExecute(curQuery, hContext, useErrException)

        If getIntos Then
          While dbHandle.FetchNext(index, hContext, useErrException)

            ' NumIntos is read on every row, so each row gets the same number of columns as the
            ' statement declares.
            Dim noOfIntos As Integer = curQuery.NumIntos
            Dim col As Integer

            For col = 1 To noOfIntos
              ' GetInto fills firstCol with column col, counting from 1; one failed read ends
              ' Populate with False, keeping the rows already added.
              getIntos = curQuery.GetInto(col, firstCol)

              If getIntos Then
                sResult = sResult & firstCol & Chr(9)
              Else
                Return False
              End If
            Next

            ' Only one trailing tab is removed: values "A","B" give "A\tB\t" then "A\tB", while
            ' "A","" give "A\t\t" then "A\t", so an empty last column survives as a trailing tab.
            ' With zero INTO columns sResult is empty, Mid is called with start 0 and throws, and
            ' the catch returns False.
            If Mid(sResult, sResult.Length, 1) = Chr(9) Then
              sResult = Mid(sResult, 1, sResult.Length - 1)
            End If

            Items.Add(sResult)
            ' Reset so the next fetched row starts from an empty string.
            sResult = String.Empty

          End While

          curQuery = Nothing
          Return True
        Else
          Return False
        End If
      Catch ex As Exception
        SalTrace.WriteLine("VisListBox", "Populate", "Exception occurred:  " & ex.Message, TraceLevel.Warning)
        Return False
      End Try
    End Function

    ''' <summary>
    ''' The count is read after a Refresh; -1 distinguishes a failure from an empty list, which
    ''' gives 0.
    ''' </summary>
    Function QueryCount() As Long Implements ISalList.QueryCount
      Try
        MyBase.Refresh()
        Return Items.Count
      Catch ex As Exception
        SalTrace.WriteLine("VisListBox", "QueryCount", "Exception occurred:  " & ex.Message, TraceLevel.Warning)
        Return -1
      End Try
    End Function

    Function Redraw(ByVal bRedraw As Boolean) As Boolean Implements ISalList.Redraw

      Try
        ' The result is True whenever Refresh completes without throwing.
        MyBase.Refresh()
        Return True
      Catch ex As Exception
        SalTrace.WriteLine("VisListBox", "Redraw", "Exception occurred:  " & ex.Message, TraceLevel.Warning)
        Return False
      End Try
    End Function

    Function VisListClearSelection() As Boolean Implements ISalList.VisListClearSelection
      SetSelect(-1)
      Return True
    End Function

    ''' <summary>
    ''' Each pass deletes the entry at the last position of SelectedIndices, whose count is read
    ''' once before the loop.
    ''' </summary>
    Function VisListDeleteSelected() As Long Implements ISalList.VisListDeleteSelected
      'this emulates the salwindows delete
      Dim iRC As Boolean
      Dim i As Integer
      For i = 0 To Me.SelectedIndices.Count - 1
        Me.Delete(Me.SelectedIndices(Me.SelectedIndices.Count - 1))
        iRC = True
      Next
      ' After a For loop the counter has moved one past its end, so deleting three selected items
      ' returns 3; with nothing selected the loop body never runs and -1 is returned.
      If iRC Then Return i Else Return -1
    End Function

    ''' <summary>
    ''' Returns -1 for an index outside the list, LBS_NoAutoResize (&amp;H4000000) when the item is
    ''' selected, and 0 otherwise.
    ''' </summary>
    Function VisListGetFlags(ByVal nIdx As Long) As Long Implements ISalList.VisListGetFlags
      'in salwindows you get the selectstate and the enablestate
      'Don't think enables states exist in .net
      If nIdx < 0 Or nIdx >= Me.Items.Count Then
        Return -1
      End If
      ' Items must be ListViewItem instances here; any other item type raises
      ' InvalidCastException, which this method does not catch.
      Dim iRC As Boolean = CType(Me.Items(nIdx), Runtime.Wpf.Emulation.ListViewItem).Selected
      If iRC Then
        Return LBS_NoAutoResize
      End If
      Return 0
    End Function

    ''' <summary>
    ''' The branch is chosen by list kind: picture lists insert text and then set ForeColor, radio
    ''' and checkbox lists insert an unchecked radio item and color it, and color lists insert a new
    ''' colored VisListItem directly.
    ''' </summary>
    Function VisListInsertColor(ByVal nIdx As Long, ByVal newText As String, newColor As Long) As Long Implements ISalList.VisListInsertColor
      Dim index As Long
      Try
        If mBehaviorType = VisListType.Picture Then
          ' Insert returns -1 on failure, which the guard below uses to skip coloring.
          index = Insert(nIdx, newText)
        ElseIf mBehaviorType = VisListType.Radiobutton Or mBehaviorType = VisListType.Checkbox Then
          index = Me.InsertRadio(nIdx, newText, False)
          ' The SAL color is converted with COLOR_IndexWindowText as the index passed alongside
          ' it; the radio item is colored through VisListItem.SetColor rather than ForeColor.
          CType(Items(index), VisListItem).SetColor(SalWindows.SalColorToDotNetColor(newColor, SalWindows.COLOR_IndexWindowText))
          Return index
        ElseIf mBehaviorType = VisListType.Color Then
          Dim newItem As New VisListItem(newText, SalWindows.SalColorToDotNetColor(newColor, SalWindows.COLOR_IndexWindowText))
          Items.Insert(nIdx, newItem)
          ' nIdx is returned as given; Items.Insert throws for an out-of-range index, including
          ' -1, and the catch returns -1.
          Return nIdx
        End If
        If index <> -1 Then
          CType(Me.Items(index), Runtime.Wpf.Emulation.ListViewItem).ForeColor = SalWindows.SalColorToDotNetColor(newColor, SalWindows.COLOR_IndexWindowText)
        End If
        Return index
      Catch ex As Exception
        SalTrace.WriteLine("VisListBox", "VisListInsertColor", ex.Message, TraceLevel.Error)
        Return -1
      End Try
    End Function

    Function VisListAddColor(ByVal newText As String, newColor As Long) As Long Implements ISalList.VisListAddColor
      Return AddColor(newText, newColor)
    End Function

    Function VisListScroll(ByVal nIdx As Long) As Long Implements ISalList.VisListScroll
      Try
        ' Or evaluates both sides, which is harmless because neither comparison can throw.
        If nIdx < 0 Or nIdx >= Me.Items.Count Then Return -1
        Dim newItem As Runtime.Wpf.Emulation.ListViewItem = CType(Me.Items(nIdx), Runtime.Wpf.Emulation.ListViewItem)
        Return 1
      Catch ex As Exception
        SalTrace.WriteLine("VisListBox", "VisListScroll", ex.Message, TraceLevel.Error)
        Return -1
      End Try
    End Function

    Function VisListSetText(ByVal nIdx As Long, newText As String) As Long Implements ISalList.VisListSetText
      Try
        ' An index outside 0 to Count-1 returns -1 before any cast is attempted.
        If nIdx < 0 Or nIdx >= Me.Items.Count Then Return -1
        Dim newItem As Runtime.Wpf.Emulation.ListViewItem = CType(Me.Items(nIdx), Runtime.Wpf.Emulation.ListViewItem)
        newItem.Text = newText
      Catch ex As Exception
        SalTrace.WriteLine("VisListBox", "VisListSetText", ex.Message, TraceLevel.Error)
        Return -1
      End Try
    End Function

    Function VisListSetValue(ByVal nIdx As Long, newValue As Long) As Long Implements ISalList.VisListSetValue
      Try
        If nIdx < 0 Or nIdx >= Me.Items.Count Then Return -1
        Dim newItem As Runtime.Wpf.Emulation.ListViewItem = CType(Me.Items(nIdx), Runtime.Wpf.Emulation.ListViewItem)
        ' The number is stored in the item's Tag as a boxed Long.
        newItem.Tag = newValue
      Catch ex As Exception
        SalTrace.WriteLine("VisListBox", "VisListSetValue", ex.Message, TraceLevel.Error)
        Return -1
      End Try
    End Function

    Function VisListGetDropDownState() As Boolean Implements ISalList.VisListGetDropDownState
      Return False
    End Function

    Function VisListGetIndexFromPoint(ByVal pointX As Long, pointY As Long) As Long Implements ISalList.VisListGetIndexFromPoint
      Try
        Return -1
      Catch ex As Exception
        SalTrace.WriteLine("VisListBox", "VisListGetIndexFromPoint", ex.Message, TraceLevel.Warning)
        Return -1
      End Try
    End Function

    ''' <summary> This function appends a picture and string data to the end of a list </summary>
    Function AddPicture(ByVal strText As String, ByVal picNormal As Integer, ByVal picSelect As Integer) As Long Implements ISalList.VisListAddPicture
      ' Resource numbers are resolved to picture objects first, then passed to the Object
      ' overload, which does the type check and casts.
      Return AddPicture(strText, SalResource.GetResource(picNormal), SalResource.GetResource(picSelect))
    End Function

    ''' <summary> This function appends a picture and string data to the end of a list </summary>
    Function AddPicture(ByVal strText As String, ByVal picNormal As Object, ByVal picSelect As Object) As Long
      Try
        ' Only picture lists accept pictures; any other kind returns -1 without adding.
        If mBehaviorType <> VisListType.Picture Then Return -1
        ' VisListItem takes the select picture before the normal one, the reverse of this method's
        ' parameter order; a picture that is not a Bitmap throws InvalidCastException and gives
        ' -1.
        Dim newItem As New VisListItem(strText, CType(picSelect, Bitmap), CType(picNormal, Bitmap))
        ' Items.Add returns the position of the appended entry, which becomes the result.
        Return Items.Add(newItem)
      Catch ex As Exception
        SalTrace.WriteLine("VisListBox", "AddPicture", "Exception occurred:  " & ex.Message, TraceLevel.Warning)
        Return -1
      End Try
    End Function


    ''' <summary> This function appends one item to the end of a list box, displaying a picture, a string and carrying a value associated with the item's string </summary>
    Function AddPictureValue(ByVal strText As String, ByVal picNormal As Integer, ByVal picSelect As Integer, ByVal itemValue As Long) As Long Implements ISalList.VisListAddPictureValue
      ' Resource numbers resolve through SalResource before the Object overload builds the item
      ' and stores itemValue.
      Return AddPictureValue(strText, SalResource.GetResource(picNormal), SalResource.GetResource(picSelect), itemValue)
    End Function

    ''' <summary> This function appends one item to the end of a list box, displaying a picture, a string and carrying a value associated with the item's string </summary>
    Function AddPictureValue(ByVal strText As String, ByVal picNormal As Object, ByVal picSelect As Object, ByVal itemValue As Long) As Long
      Try
        ' Same type gate as AddPicture: only picture lists accept the item, and itemValue is set
        ' before the item is added.
        If mBehaviorType <> VisListType.Picture Then Return -1
        Dim newItem As New VisListItem(strText, CType(picSelect, Bitmap), CType(picNormal, Bitmap))
        newItem.Value = itemValue
        Return Items.Add(newItem)
      Catch ex As Exception
        SalTrace.WriteLine("VisListBox", "AddPictureValue", "Exception occurred:  " & ex.Message, TraceLevel.Warning)
        Return -1
      End Try
    End Function

    ''' <summary> This function adds a new line of data and the associated bitmap, just inserts it </summary>
    Function InsertPicture(ByVal index As Long, ByVal strText As String, ByVal picNormal As Integer, ByVal picSelect As Integer) As Long Implements ISalList.VisListInsertPicture
      ' Resource numbers are turned into picture objects, then handed to the Object overload for
      ' insertion.
      Return InsertPicture(index, strText, SalResource.GetResource(picNormal), SalResource.GetResource(picSelect))
    End Function

    ''' <summary> This function adds a new line of data and the associated bitmap, just inserts it </summary>
    Function InsertPicture(ByVal index As Long, ByVal strText As String, ByVal picNormal As Object, ByVal picSelect As Object) As Long
      Dim imageLeft As Integer
      Dim backcolor As Color
      Try
        ' The base control is refreshed before the list kind is checked or any item is inserted.
        MyBase.Refresh()
        If mBehaviorType = VisListType.Picture Then
          Dim newItem As New VisListItem(strText, CType(picSelect, Bitmap), CType(picNormal, Bitmap))
          ' An index of -1 appends and reports the new last position, e.g. 4 in a list that held 4
          ' items.
          If index = -1 Then
            Me.Items.Add(newItem)
            index = (Me.Items.Count - 1)
          Else
            ' An index past the end raises ArgumentOutOfRangeException, which the catch below
            ' turns into -1; only that exception is caught, so other exceptions reach the caller.
            Me.Items.Insert(index, newItem)
          End If
          Return index
        Else
          Return -1
        End If
      Catch ex As ArgumentOutOfRangeException
        SalTrace.WriteLine("VisListBox", "InsertPicture", "The index parameter is less than zero or greater than or equal to the value of the Count property of the ListView.ListViewItemCollection.", TraceLevel.Warning)
        Return -1
      End Try
    End Function

    ''' <summary> This function inserts one item in a list box, displaying a picture, a string and carrying a value associated with the item's string </summary>
    Function InsertPictureValue(ByVal index As Long, ByVal strText As String, ByVal picNormal As Integer, ByVal picSelect As Integer, ByVal itemValue As Long) As Long Implements ISalList.VisListInsertPictureValue
      Return InsertPictureValue(index, strText, SalResource.GetResource(picNormal), SalResource.GetResource(picSelect), itemValue)
    End Function

    ''' <summary> This function inserts one item in a list box, displaying a picture, a string and carrying a value associated with the item's string </summary>
    Function InsertPictureValue(ByVal index As Long, ByVal strText As String, ByVal picNormal As Object, ByVal picSelect As Object, ByVal itemValue As Long) As Long
      Dim imageLeft As Integer
      Dim backcolor As Color
      Try
        ' Same insertion rules as InsertPicture, plus itemValue stored on the item before it is
        ' placed in the list.
        If mBehaviorType = VisListType.Picture Then
          Dim newItem As New VisListItem(strText, CType(picSelect, Bitmap), CType(picNormal, Bitmap))
          newItem.Value = itemValue
          If index = -1 Then
            Me.Items.Add(newItem)
            index = (Me.Items.Count - 1)
          Else
            Me.Items.Insert(index, newItem)
          End If
          Return index
        Else
          Return -1
        End If
      Catch ex As ArgumentOutOfRangeException
        ' Unlike InsertPicture, this method also catches every other exception and returns -1 for
        ' it.
        SalTrace.WriteLine("VisListBox", "InsertPictureValue", "The index parameter is less than zero or greater than or equal to the value of the Count property of the ListView.ListViewItemCollection.", TraceLevel.Warning)
        Return -1
      Catch ex As Exception
        SalTrace.WriteLine("VisListBox", "InsertPictureValue", "Exception occurred:  " & ex.Message, TraceLevel.Warning)
        Return -1
      End Try
    End Function

    ''' <summary> This function changes pictures and text at a specific index </summary>
    Function SetPicture(ByVal index As Long, ByVal picNormal As Integer, ByVal picSelect As Integer) As Long Implements ISalList.VisListSetPicture
      ' Resource numbers are resolved to picture objects before the Object overload checks the
      ' index.
      Return SetPicture(index, SalResource.GetResource(picNormal), SalResource.GetResource(picSelect))
    End Function

    ''' <summary> This function changes pictures and text at a specific index </summary>
    Function SetPicture(ByVal index As Long, ByVal picNormal As Object, ByVal picSelect As Object) As Long
      Dim imageLeft As Integer
      Dim backcolor As Color
      ' Three outcomes: 0 for an index outside the list, -1 for a non-picture list or a failed
      ' cast, and 1 otherwise.
      If index > -1 And index < Items.Count Then
        Try
          If mBehaviorType = VisListType.Picture Then
            Dim cListViewItem As VisListItem = CType(Items(index), VisListItem)
            Return 1
          Else
            Return -1
          End If
        Catch ex As Exception
          SalTrace.WriteLine("VisListBox", "SetPicture", "Exception occurred:  " & ex.Message, TraceLevel.Warning)
          Return -1
        End Try
      Else
        Return 0
      End If
    End Function

    '' <summary> This returns the numbers of the pictures at a specific index </summary>
    Function GetPictureNumber(ByVal index As Long, ByRef picNormal As Integer, ByRef picSelect As Integer) As Long
      ' Both pictures are fetched first, then each object is mapped back to its resource number
      ' through SalResource.GetResourceNumber.
      Dim bmpNormal, bmpSelect As Object
      ' The numbers are only written when GetPicture reports 0; on -1 the ByRef arguments are left
      ' as passed.
      If GetPicture(index, bmpNormal, bmpSelect) = 0 Then
        picNormal = SalResource.GetResourceNumber(bmpNormal)
        picSelect = SalResource.GetResourceNumber(bmpSelect)
        Return 0
      Else
        Return -1
      End If
    End Function


    ''' <summary>
    ''' Fills both ByRef pictures from a VisListItem and returns 0; a non-picture list, an
    ''' out-of-range index or a non-VisListItem entry returns -1 and leaves them unchanged.
    ''' </summary>
    Function GetPicture(ByVal index As Long, ByRef picNormal As Object, ByRef picSelect As Object) As Long
      Try
        MyBase.Refresh()
        If mBehaviorType = VisListType.Picture Then
          ' An out-of-range index throws here rather than being checked first, and the catch
          ' reports -1.
          Dim cListViewItem As VisListItem = CType(Items(index), VisListItem)
          picNormal = cListViewItem.NormalPicture
          picSelect = cListViewItem.SelectPicture
          Return 0
        Else
          Return -1
        End If
      Catch ex As Exception
        SalTrace.WriteLine("VisListBox", "GetPicture", "Exception occurred:  " & ex.Message, TraceLevel.Warning)
        Return -1
      End Try
    End Function

    ''' <summary>
    ''' Only picture lists accept a style; whatever style value is passed, the control is then made
    ''' selectable with standard double-click handling and True is returned, while other list kinds
    ''' return False.
    ''' </summary>
    Function Set_Style(ByVal style As Long) As Boolean
      If mBehaviorType = VisListType.Picture Then
        Select Case style
          Case 4
          Case 2
          Case LBS_KillFocusFrameSelect
          Case LBS_KillFocusNoSelect
          Case LBS_SetWidthEachInsert
          Case LBS_ShowPicCenter
          Case LBS_ShowSelectText
          Case LBS_ShowSelectTextPicture
        End Select
        MyBase.SetStyle(Runtime.Wpf.Emulation.ControlStyles.Selectable, True)
        MyBase.SetStyle(Runtime.Wpf.Emulation.ControlStyles.StandardDoubleClick, True)
        Return True
      End If
      Return False
    End Function

    ''' <summary>
    ''' Returns 0 for an index outside the list, -1 for a list that is neither picture nor color or
    ''' for an entry that is not a VisListItem, and 1 once the converted color is applied.
    ''' </summary>
    Function SetColor(ByVal index As Long, ByVal color As Long) As Long
      Dim WinFormsColor As Drawing.Color
      If index > -1 And index < Items.Count Then
        Try
          If Not (mBehaviorType = VisListType.Picture Or mBehaviorType = VisListType.Color) Then
            Return -1
          End If
          Dim newItem As VisListItem = CType(Items(index), VisListItem)
          ' The SAL color number is converted with COLOR_IndexWindowText as the index passed
          ' alongside it.
          WinFormsColor = SalWindows.SalColorToDotNetColor(color, SalWindows.COLOR_IndexWindowText)
          newItem.SetColor(WinFormsColor)
          Return 1
        Catch ex As Exception
          SalTrace.WriteLine("VisListBox", "SetColor", "Exception occurred:  " & ex.Message, TraceLevel.Warning)
          Return -1
        End Try
      Else
        Return 0
      End If
    End Function

    ''' <summary>
    ''' Returns 0 when the index is in range and the entry is a VisListItem, and -1 otherwise.
    ''' </summary>
    Function GetColor(ByVal index As Long) As Long
      Dim newItem As VisListItem
      If index > -1 And index < Items.Count Then
        Try
          newItem = CType(Items(index), VisListItem)
          Return 0
        Catch ex As Exception
          SalTrace.WriteLine("VisListBox", "GetColor", ex.Message, TraceLevel.Error)
          Return -1
        End Try
      Else
        Return -1
      End If

    End Function

    ''' <summary> This function appends one item to the end of a list box and carries a value associated with the item's string </summary>
    Function AddRadio(ByVal newValue As String, ByVal isChecked As Boolean) As Long
      ' Radio-button and checkbox lists share this path; any other kind returns -1 without adding.
      If mBehaviorType = VisListType.Radiobutton Or mBehaviorType = VisListType.Checkbox Then
        ' Here the second constructor argument comes from whether the box allows multiple
        ' selection.
        Dim newItem As New VisListItem(newValue, (Me.SelectionMode = SelectionMode.Multiple))
        Dim index As Long = Items.Add(newItem)
        ' The checked state is applied only after the item is in Items, and the index from
        ' Items.Add is returned.
        newItem.SetChecked(isChecked)
        Return index
      End If
      Return -1

    End Function

    ''' <summary> This function appends one item to the end of a list box and carries a value associated with the item's string </summary>
    Function AddRadioValue(ByVal strText As String, ByVal bChecked As Boolean, ByVal itemValue As Long) As Long
      Dim newItem As VisListItem
      Try
        If mBehaviorType = VisListType.Radiobutton Or mBehaviorType = VisListType.Checkbox Then
          ' The second constructor argument is True only for checkbox lists.
          newItem = New VisListItem(strText, (mBehaviorType = VisListType.Checkbox))
          newItem.Value = itemValue
          If mBehaviorType = VisListType.Checkbox Then
            If bChecked Then
            End If
            Items.Add(newItem)
          Else
            Items.Add(newItem)
          End If
          newItem.SetChecked(bChecked)
          ' The position is looked up with IndexOf after the item is added and checked.
          Return Items.IndexOf(newItem)
        Else
          Return -1
        End If
      Catch ex As Exception
        SalTrace.WriteLine("VisListBox", "AddValue", "Exception occurred:  " & ex.Message, TraceLevel.Warning)
        Return -1
      End Try
    End Function

    ''' <summary> This function inserts one item in a list box and carries a value associated with the item's string </summary>
    Function InsertRadio(ByVal index As Long, ByVal strText As String, ByVal bChecked As Boolean) As Long
      Dim backcolor As Color
      Try
        ' Radio and checkbox lists only; VisListInsertColor also calls this to insert unchecked
        ' items before coloring them.
        If mBehaviorType = VisListType.Radiobutton Or mBehaviorType = VisListType.Checkbox Then
          Dim newItem As VisListItem
          If mBehaviorType = VisListType.Checkbox Then
            newItem = New VisListItem(strText, True)
          Else
            newItem = New VisListItem(strText, False)
          End If
          ' An index of -1 appends and reports Count-1; any other index goes through Items.Insert,
          ' whose out-of-range exception becomes -1.
          If index = -1 Then
            Me.Items.Add(newItem)
            index = (Me.Items.Count - 1)
          Else
            Me.Items.Insert(index, newItem)
          End If
          ' Checked state is set after insertion, so the item is already in Items when SetChecked
          ' runs.
          newItem.SetChecked(bChecked)
          Return index
        Else
          Return -1
        End If
      Catch ex As ArgumentOutOfRangeException
        SalTrace.WriteLine("VisListBox", "Insert", "The index parameter is less than zero or greater than or equal to the value of the Count property of the ListView.ListViewItemCollection.", TraceLevel.Warning)
        Return -1
      Catch ex As Exception
        SalTrace.WriteLine("VisListBox", "Insert", "Exception occurred:  " & ex.Message, TraceLevel.Warning)
        Return -1
      End Try
    End Function

    ''' <summary> This function appends one item to the end of a list box and carries a value associated with the item's string </summary>
    Function InsertRadioValue(ByVal index As Long, ByVal strText As String, ByVal bChecked As Boolean, ByVal itemValue As Long) As Long
      Dim newItem As VisListItem
      Dim backcolor As Color
      Try
        ' Follows InsertRadio, except itemValue is stored after insertion and before the checked
        ' state is applied.
        If mBehaviorType = VisListType.Radiobutton Or mBehaviorType = VisListType.Checkbox Then
          If mBehaviorType = VisListType.Checkbox Then
            newItem = New VisListItem(strText, True)
          Else
            newItem = New VisListItem(strText, False)
          End If
          If index = -1 Then
            Items.Add(newItem)
            index = (Items.Count - 1)
          Else
            ' Only ArgumentOutOfRangeException is caught in this method; other exceptions reach
            ' the caller.
            Items.Insert(index, newItem)
          End If
          newItem.Value = itemValue
          newItem.SetChecked(bChecked)
          Return index
        Else
          Return -1
        End If
      Catch ex As ArgumentOutOfRangeException
        SalTrace.WriteLine("VisListBox", "InsertValue", "The index parameter is less than zero or greater than or equal to the value of the Count property of the ListView.ListViewItemCollection.", TraceLevel.Warning)
        Return -1
      End Try
    End Function


  End Class 'VisListbox
End Namespace

#End If
