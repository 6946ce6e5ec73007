' Static entry points that let callers act on a window object through list, MDI, picture, scroll,
' print, message and ribbon operations, each routed to the matching interface or control class.
' Every method first rejects a null window by writing a warning through SalTrace and returning a
' neutral value: 0, False, String.Empty or Nothing. Most then test the object against one
' interface or class and, on a mismatch, log a second warning and return the same neutral value;
' otherwise they cast and forward their arguments. Some picture setters test concrete types such
' as SalTreeControl or SalPictureBox first, and some reorder the arguments before forwarding. The
' methods keep no state of their own.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Windows


Namespace Flat
  Partial Public NotInheritable Class SalWin

#Region "Methods"

#Region "List Procedures"

    ''' <summary>
    ''' Hands back whatever ISalList.QuerySelection returns; the null and wrong-type paths also
    ''' yield 0, so a 0 result alone does not show whether the list was reached.
    ''' </summary>
    <Description("Returns the index and the value of the selected line.")> _
    Public Shared Function ListQuerySelection(ByVal obj As ISalWindow) As Long
      ' The null guard runs before the type test because TypeOf on Nothing is simply False, and
      ' the trace would then report the wrong cause.
      If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "ListQuerySelection", "Object is null", Diagnostics.TraceLevel.Warning)
        Return 0
      End If

      ' This is the negated type test: any object that does not implement ISalList is rejected
      ' here, before the CType cast below could throw an InvalidCastException.
      If TypeOf obj Is ISalList = False Then
        SalTrace.WriteLine("SalWin", "ListQuerySelection", "Object is not the correct type", Diagnostics.TraceLevel.Warning)
        Return 0
      End If

      ' The cast cannot fail at this point because the TypeOf test above has already established
      ' that the object implements ISalList.
      Return CType(obj, ISalList).QuerySelection()
    End Function

    ''' <summary>
    ''' arg1 is passed unchanged to ISalList.QueryState, which gives it its meaning; this wrapper
    ''' returns False both for a failed query and for a missing or non-list window.
    ''' </summary>
    <Description("Retrieve the status of one or more list objects or components.")> _
    Public Shared Function ListQueryState(ByVal obj As ISalWindow, ByVal arg1 As Long) As Boolean
      If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "ListQueryState", "Object is null", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      If TypeOf obj Is ISalList = False Then
        SalTrace.WriteLine("SalWin", "ListQueryState", "Object is not the correct type", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      Return CType(obj, ISalList).QueryState(arg1)
    End Function

    ''' <summary>
    ''' arg2 is ByRef, so the list writes the text straight into the caller's variable; on the null
    ''' or wrong-type path it keeps whatever the caller supplied and 0 is returned.
    ''' </summary>
    <Description("Fill a SAL variable with the item at the specified index of a ListBox, ComboBox, ListView, ListViewColumn or ImageList.")> _
    Public Shared Function ListQueryText(ByVal obj As ISalWindow, ByVal arg1 As Long, ByRef arg2 As String) As Long
      If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "ListQueryText", "Object is null", Diagnostics.TraceLevel.Warning)
        Return 0
      End If

      If TypeOf obj Is ISalList = False Then
        SalTrace.WriteLine("SalWin", "ListQueryText", "Object is not the correct type", Diagnostics.TraceLevel.Warning)
        Return 0
      End If

      Return CType(obj, ISalList).QueryText(arg1, arg2)
    End Function

    ''' <summary>
    ''' Uses the same guard pattern as ListQueryText, but only the numeric length comes back and no
    ''' string is produced.
    ''' </summary>
    <Description("Returns the length of the string at the specified index of a ListBox, ComboBox, ListView, ListViewColumn or ImageList.")> _
    Public Shared Function ListQueryTextLength(ByVal obj As ISalWindow, ByVal arg1 As Long) As Long
      If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "ListQueryTextLength", "Object is null", Diagnostics.TraceLevel.Warning)
        Return 0
      End If

      If TypeOf obj Is ISalList = False Then
        SalTrace.WriteLine("SalWin", "ListQueryTextLength", "Object is not the correct type", Diagnostics.TraceLevel.Warning)
        Return 0
      End If

      Return CType(obj, ISalList).QueryTextLength(arg1)
    End Function

    ''' <summary>
    ''' String-returning counterpart of ListQueryText: the failure paths return String.Empty rather
    ''' than Nothing, so callers need no null check, but an empty item cannot be told apart from a
    ''' failure.
    ''' </summary>
    <Description("Returns the item at the specified index of a ListBox, ComboBox, ListView Column, or ListView ImageList.")> _
    Public Shared Function ListQueryTextX(ByVal obj As ISalWindow, ByVal arg1 As Long) As String
      If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "ListQueryTextX", "Object is null", Diagnostics.TraceLevel.Warning)
        Return String.Empty
      End If

      If TypeOf obj Is ISalList = False Then
        SalTrace.WriteLine("SalWin", "ListQueryTextX", "Object is not the correct type", Diagnostics.TraceLevel.Warning)
        Return String.Empty
      End If

      Return CType(obj, ISalList).QueryTextX(arg1)
    End Function


    ''' <summary>
    ''' arg1 is forwarded as the redraw flag, and the Boolean from ISalList.Redraw is returned as
    ''' is.
    ''' </summary>
    <Description("Enable/Disable ActiveX control drawing changes.")> _
    Public Shared Function ListRedraw(ByVal obj As ISalWindow, ByVal arg1 As Boolean) As Boolean
      If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "ListRedraw", "Object is null", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      If TypeOf obj Is ISalList = False Then
        SalTrace.WriteLine("SalWin", "ListRedraw", "Object is not the correct type", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      Return CType(obj, ISalList).Redraw(arg1)
    End Function

    ''' <summary>
    ''' arg1 and arg2 reach ISalList.SelectString in the same order; the Long result comes from the
    ''' list, and 0 is also what a null or non-list window produces.
    ''' </summary>
    <Description("Attempt to match the value specified with the list in the ListBox or ComboBox.")> _
    Public Shared Function ListSelectString(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As String) As Long
      If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "ListSelectString", "Object is null", Diagnostics.TraceLevel.Warning)
        Return 0
      End If

      If TypeOf obj Is ISalList = False Then
        SalTrace.WriteLine("SalWin", "ListSelectString", "Object is not the correct type", Diagnostics.TraceLevel.Warning)
        Return 0
      End If

      Return CType(obj, ISalList).SelectString(arg1, arg2)
    End Function

    ''' <summary>
    ''' The Long and the Boolean are both forwarded unchanged; the guards make the method return
    ''' False rather than throw when the window is not a list.
    ''' </summary>
    <Description("Set whether a ListBox allows one or multiple values to be selected.")> _
    Public Shared Function ListSetMultiSelect(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As Boolean) As Boolean
      If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "ListSetMultiSelect", "Object is null", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      If TypeOf obj Is ISalList = False Then
        SalTrace.WriteLine("SalWin", "ListSetMultiSelect", "Object is not the correct type", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      Return CType(obj, ISalList).SetMultiSelect(arg1, arg2)
    End Function

    <Description("Change the value in a ComboBox, ListBox, ListView or ComboBoxEx control.")> _
    Public Shared Function ListSetSelect(ByVal obj As ISalWindow, ByVal arg1 As Long) As Boolean
      If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "ListSetSelect", "Object is null", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      If TypeOf obj Is ISalList = False Then
        SalTrace.WriteLine("SalWin", "ListSetSelect", "Object is not the correct type", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      Return CType(obj, ISalList).SetSelect(arg1)
    End Function

    ''' <summary>
    ''' Two overloads share this name so that callers holding either a SalDecimalArray or a
    ''' SalNumericArray(Of SalDecimal) bind at compile time to ISalList.SetTabs without converting
    ''' the array; apart from that, the bodies are identical.
    ''' </summary>
    <Description("Change the display of list object elements into tabular columns.")> _
    Public Shared Function ListSetTabs(ByVal obj As ISalWindow, ByVal arg1 As SalDecimalArray) As Boolean
      If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "ListSetTabs", "Object is null", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      If TypeOf obj Is ISalList = False Then
        SalTrace.WriteLine("SalWin", "ListSetTabs", "Object is not the correct type", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      Return CType(obj, ISalList).SetTabs(arg1)
    End Function

    ''' <summary>
    ''' Overload resolution picks this body for a SalNumericArray(Of SalDecimal) argument; keep its
    ''' guards in step with the SalDecimalArray version above.
    ''' </summary>
    <Description("Change the display of list object elements into tabular columns.")> _
    Public Shared Function ListSetTabs(ByVal obj As ISalWindow, ByVal arg1 As SalNumericArray(Of SalDecimal)) As Boolean
      If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "ListSetTabs", "Object is null", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      If TypeOf obj Is ISalList = False Then
        SalTrace.WriteLine("SalWin", "ListSetTabs", "Object is not the correct type", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      Return CType(obj, ISalList).SetTabs(arg1)
    End Function

#End Region

#Region "MDI Procedures"
    ''' <summary>
    ''' The MDI procedures test against the concrete class SalMDI rather than an interface, so only
    ''' that class or a type derived from it passes.
    ''' </summary>
    Public Shared Function MDIArrangeIcons(ByVal obj As ISalWindow) As Boolean
      If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "MDIArrangeIcons", "Object is null", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      If TypeOf obj Is SalMDI = False Then
        SalTrace.WriteLine("SalWin", "MDIArrangeIcons", "Object is not the correct type", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      Return CType(obj, SalMDI).ArrangeIcons()
    End Function

    ''' <summary>
    ''' Forwards to SalMDI.Cascade with no arguments; the guard paths return False, the same failure
    ''' value the other MDI calls use.
    ''' </summary>
    Public Shared Function MDICascade(ByVal obj As ISalWindow) As Boolean
      If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "MDICascade", "Object is null", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      If TypeOf obj Is SalMDI = False Then
        SalTrace.WriteLine("SalWin", "MDICascade", "Object is not the correct type", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      Return CType(obj, SalMDI).Cascade()
    End Function

    ''' <summary>
    ''' arg1 is passed straight to SalMDI.Tile, which decides what it does.
    ''' </summary>
    Public Shared Function MDITile(ByVal obj As ISalWindow, ByVal arg1 As Boolean) As Boolean
      If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "MDITile", "Object is null", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      If TypeOf obj Is SalMDI = False Then
        SalTrace.WriteLine("SalWin", "MDITile", "Object is not the correct type", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      Return CType(obj, SalMDI).Tile(arg1)
    End Function
#End Region

#Region "Moves Window/Control"

    ''' <summary>
    ''' No type test is needed because MoveObject is a member of ISalWindow itself, so any non-null
    ''' window can be moved; arg1 and arg2 are forwarded in that order as Decimal coordinates.
    ''' </summary>
    <Description("Absolute move of the top-left corner of a window object on the screen.")> _
    Public Shared Function MoveWindow(ByVal obj As ISalWindow, ByVal arg1 As Decimal, ByVal arg2 As Decimal) As Boolean
      If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "MoveWindow", "Object is null", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      Return obj.MoveObject(arg1, arg2)
    End Function

#End Region

#Region "Window/Controls handle functions"

    ''' <summary>
    ''' Returns the window's ParentForm member through ISalWindow; a null argument yields Nothing,
    ''' so callers must be ready for Nothing here as well as for whatever ParentForm holds.
    ''' </summary>
    Public Shared Function ParentWindow(ByVal obj As ISalWindow) As ISalWindow
      If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "ParentWindow", "Object is null", Diagnostics.TraceLevel.Warning)
        Return Nothing
      End If

      Return obj.ParentForm
    End Function

#End Region

#Region "Picture procedures"

    ''' <summary>
    ''' The picture procedures accept any object implementing ISalPicture, except where a concrete
    ''' type is tested first further down.
    ''' </summary>
    <Description("Deletes the image from a PictureBox.")> _
    Public Shared Function PicClear(ByVal obj As ISalWindow) As Boolean
      If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "PicClear", "Object is null", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      If TypeOf obj Is ISalPicture = False Then
        SalTrace.WriteLine("SalWin", "PicClear", "Object is not the correct type", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      Return CType(obj, ISalPicture).PicClear()
    End Function

    ''' <summary>
    ''' Both out arguments are ByRef: the picture fills arg1 with the image bytes and may update
    ''' arg2, while the Long result is its own. On the guard paths neither argument is touched and 0
    ''' is returned.
    ''' </summary>
    <Description("PictureBox/TreeView - Get the image from a PictureBox into a SalBinary variable..")> _
    Public Shared Function PicGetImage(ByVal obj As ISalWindow, ByRef arg1 As Byte(), ByRef arg2 As Long) As Long
      If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "PicGetImage", "Object is null", Diagnostics.TraceLevel.Warning)
        Return 0
      End If

      If TypeOf obj Is ISalPicture = False Then
        SalTrace.WriteLine("SalWin", "PicGetImage", "Object is not the correct type", Diagnostics.TraceLevel.Warning)
        Return 0
      End If

      Return CType(obj, ISalPicture).PicGetImage(arg1, arg2)
    End Function

    ''' <summary>
    ''' arg1 is passed by value and arg2 by reference, so the picture can replace the caller's byte
    ''' array; the String overload further down differs only in arg2's type.
    ''' </summary>
    <Description("PictureBox - Get the file name from a PictureBox control.")> _
    Public Shared Function PicGetString(ByVal obj As ISalWindow, ByVal arg1 As Long, ByRef arg2 As Byte()) As Long
      If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "PicGetString", "Object is null", Diagnostics.TraceLevel.Warning)
        Return 0
      End If

      If TypeOf obj Is ISalPicture = False Then
        SalTrace.WriteLine("SalWin", "PicGetString", "Object is not the correct type", Diagnostics.TraceLevel.Warning)
        Return 0
      End If

      Return CType(obj, ISalPicture).PicGetString(arg1, arg2)
    End Function

    ''' <summary>
    ''' String overload of PicGetImage: Visual Basic picks it when the caller's first out argument
    ''' is a String variable, which ISalPicture.PicGetImage then receives ByRef to fill in.
    ''' </summary>
    Public Shared Function PicGetImage(ByVal obj As ISalWindow, ByRef arg1 As String, ByRef arg2 As Long) As Long
      If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "PicGetImage", "Object is null", Diagnostics.TraceLevel.Warning)
        Return 0
      End If

      If TypeOf obj Is ISalPicture = False Then
        SalTrace.WriteLine("SalWin", "PicGetImage", "Object is not the correct type", Diagnostics.TraceLevel.Warning)
        Return 0
      End If

      Return CType(obj, ISalPicture).PicGetImage(arg1, arg2)
    End Function

    ''' <summary>
    ''' String overload of PicGetString, with the same guards and forwarding as the byte-array
    ''' version.
    ''' </summary>
    Public Shared Function PicGetString(ByVal obj As ISalWindow, ByVal arg1 As Long, ByRef arg2 As String) As Long
      If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "PicGetString", "Object is null", Diagnostics.TraceLevel.Warning)
        Return 0
      End If

      If TypeOf obj Is ISalPicture = False Then
        SalTrace.WriteLine("SalWin", "PicGetString", "Object is not the correct type", Diagnostics.TraceLevel.Warning)
        Return 0
      End If

      Return CType(obj, ISalPicture).PicGetString(arg1, arg2)
    End Function

    ''' <summary>
    ''' arg1 is typed Object, so any value reaches ISalPicture.PicSet without a check here;
    ''' interpreting it together with arg2 is left to the picture.
    ''' </summary>
    Public Shared Function PicSet(ByVal obj As ISalWindow, ByVal arg1 As Object, ByVal arg2 As Long) As Boolean
      If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "PicSet", "Object is null", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      If TypeOf obj Is ISalPicture = False Then
        SalTrace.WriteLine("SalWin", "PicSet", "Object is not the correct type", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      Return CType(obj, ISalPicture).PicSet(arg1, arg2)
    End Function

    ''' <summary>
    ''' Chooses a target by concrete type, testing SalPicture, then SalPictureBox, then
    ''' SalTreeControl; the first match wins, and an object matching none of them gets False.
    ''' </summary>
    Public Shared Function PicSetBinary(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As Byte()) As Boolean
      If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "PicSetBinary", "Object is null", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      ' Concrete classes are tested here instead of ISalPicture, so an object that only implements
      ' the interface is not accepted by this method.
      If TypeOf obj Is SalPicture Then
        Dim picture As ISalPicture = CType(obj, ISalPicture)
        ' The value PicSetBinary yields is not used; the method reports True as soon as the call
        ' returns without throwing.
        picture.PicSetBinary(arg1, arg2)
        Return True
      ElseIf TypeOf obj Is SalPictureBox Then
        Dim picture As SalPictureBox = CType(obj, SalPictureBox)
        picture.PicSetBinary(arg1, arg2)
        Return True
      ElseIf TypeOf obj Is SalTreeControl Then
        Dim treeView As SalTreeControl = CType(obj, SalTreeControl)
        ' The tree control receives the arguments in reversed order, so the byte array goes first
        ' and the Long second.
        treeView.PicSetBinary(arg2, arg1)
        Return True
      End If
      Return False
    End Function

    ''' <summary>
    ''' SalTreeControl is tested before ISalPicture, so a tree control is always routed to its own
    ''' PicSetFile and its result is returned directly.
    ''' </summary>
    <Description("PictureBox - Set the file name into an ActiveX control. ")> _
    Public Shared Function PicSetFile(ByVal obj As ISalWindow, ByVal arg1 As String) As Boolean
      If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "PicSetFile", "Object is null", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      If TypeOf obj Is SalTreeControl Then
        Return CType(obj, SalTreeControl).PicSetFile(arg1)
      End If

      If TypeOf obj Is ISalPicture = False Then
        SalTrace.WriteLine("SalWin", "PicSetFile", "Object is not the correct type", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      Return CType(obj, ISalPicture).PicSetFile(arg1)
    End Function

    ''' <summary>
    ''' Only SalPictureBox, or a type derived from it, is accepted; the three Long arguments are
    ''' forwarded in order, and True is returned once PicSetFit returns.
    ''' </summary>
    Public Shared Function PicSetFit(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As Long, ByVal arg3 As Long) As Boolean
      If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "PicSetFit", "Object is null", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      If TypeOf obj Is SalPictureBox = False Then
        SalTrace.WriteLine("SalWin", "PicSetFile", "Object is not the correct type", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      CType(obj, SalPictureBox).PicSetFit(arg1, arg2, arg3)
      Return True
    End Function


    ''' <summary>
    ''' CLng converts the value from ISalPicture.PicSetImage into this method's Long result; the
    ''' guard paths return 0 directly.
    ''' </summary>
    <Description("PictureBox - Set binary data into controls")> _
    Public Shared Function PicSetImage(ByVal obj As ISalWindow, ByVal arg1 As Byte(), ByVal arg2 As Long) As Long
      If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "PicSetImage", "Object is null", Diagnostics.TraceLevel.Warning)
        Return 0
      End If

      If TypeOf obj Is ISalPicture = False Then
        SalTrace.WriteLine("SalWin", "PicSetString", "Object is not the correct type", Diagnostics.TraceLevel.Warning)
        Return 0
      End If

      Return CLng(CType(obj, ISalPicture).PicSetImage(arg1, arg2))
    End Function

    ''' <summary>
    ''' This overload takes a path and a type and passes them to PicSetString in swapped order, with
    ''' the type first and the path second.
    ''' </summary>
    Public Shared Function PicSetImage(ByVal obj As ISalWindow, ByVal path As String, ByVal type As Long) As Long
      If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "PicSetImage", "Object is null", Diagnostics.TraceLevel.Warning)
        Return 0
      End If

      If TypeOf obj Is ISalPicture = False Then
        SalTrace.WriteLine("SalWin", "PicSetString", "Object is not the correct type", Diagnostics.TraceLevel.Warning)
        Return 0
      End If

      ' The Boolean is mapped to a Long: True from PicSetString gives 1 and False gives 0, the
      ' same 0 the guards return.
      Dim result As Boolean = CType(obj, ISalPicture).PicSetString(type, path)
      If result Then
        Return 1
      Else
        Return 0
      End If
    End Function

    ''' <summary>
    ''' arg1 and arg2 reach ISalPicture.PicSetString in the same order; this overload has no
    ''' tree-control branch, so a SalTreeControl passes only if it implements ISalPicture.
    ''' </summary>
    <Description("PictureBox/TreeView - Set binary data into controls")> _
    Public Shared Function PicSetString(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As Byte()) As Boolean
      If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "PicSetString", "Object is null", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      If TypeOf obj Is ISalPicture = False Then
        SalTrace.WriteLine("SalWin", "PicSetString", "Object is not the correct type", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      Return CType(obj, ISalPicture).PicSetString(arg1, arg2)
    End Function

    ''' <summary>
    ''' A SalTreeControl is checked first and handled by its own PicSetString; every other window
    ''' must implement ISalPicture.
    ''' </summary>
    <Description("PictureBox/TreeView - Set binary data into PictureBox")> _
    Public Shared Function PicSetString(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As String) As Boolean
      If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "PicSetString", "Object is null", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      If TypeOf obj Is SalTreeControl Then
        ' Returning here keeps tree controls away from the ISalPicture test below, so they are
        ' never rejected with a type warning.
        Return CType(obj, SalTreeControl).PicSetString(arg1, arg2)
      End If

      If TypeOf obj Is ISalPicture = False Then
        SalTrace.WriteLine("SalWin", "PicSetString", "Object is not the correct type", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      Return CType(obj, ISalPicture).PicSetString(arg1, arg2)
    End Function

#End Region

#Region "Screen informations"


    ''' <summary>
    ''' Like MoveWindow, this needs no type test because PixelsToFormUnits is a member of
    ''' ISalWindow; arg1 and arg2 are forwarded unchanged, and a null window yields 0.
    ''' </summary>
    <Description("Convert screen pixel value into form unit value.")> _
    Public Shared Function PixelsToFormUnits(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As Boolean) As Decimal
      If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "PixelsToFormUnits", "Object is null", Diagnostics.TraceLevel.Warning)
        Return 0
      End If

      Return obj.PixelsToFormUnits(arg1, arg2)
    End Function

#End Region

#Region "Printer procedures"

    ''' <summary>
    ''' Only windows implementing ISalTopLevelWindow can be printed; any other window is rejected
    ''' with a warning and False.
    ''' </summary>
    Public Shared Function PrtPrintForm(ByVal obj As ISalWindow) As Boolean
      If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "PrtPrintForm", "Object is null", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      If TypeOf obj Is ISalTopLevelWindow = False Then
        SalTrace.WriteLine("SalWin", "PrtPrintForm", "Object is not the correct type", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      Return CType(obj, ISalTopLevelWindow).PrintForm()
    End Function

#End Region

#Region "Query functions"

    ''' <summary>
    ''' Reads the IsEdited property of ISalControl instead of calling a method; a window that is not
    ''' an ISalControl reports False, the same value as an unedited field.
    ''' </summary>
    <Description("Determine if a field has been entered.")> _
    Public Shared Function QueryFieldEdit(ByVal obj As ISalWindow) As Boolean
      If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "QueryFieldEdit", "Object is null", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      If TypeOf obj Is ISalControl = False Then
        SalTrace.WriteLine("SalWin", "QueryFieldEdit", "Object is not the correct type", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      Return CType(obj, ISalControl).IsEdited
    End Function

#End Region

#Region "Scroll procedures"

    ''' <summary>
    ''' arg1 is ByRef so ISalScrollBar.GetPos can store the position in the caller's SalLong; the
    ''' Boolean result says whether it did, and the guard paths leave arg1 unchanged.
    ''' </summary>
    <Description("Get the current position of a scroll object control.")> _
    Public Shared Function ScrollGetPos(ByVal obj As ISalWindow, ByRef arg1 As SalLong) As Boolean
      If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "ScrollGetPos", "Object is null", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      If TypeOf obj Is ISalScrollBar = False Then
        SalTrace.WriteLine("SalWin", "ScrollGetPos", "Object is not the correct type", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      Return CType(obj, ISalScrollBar).GetPos(arg1)
    End Function


    ''' <summary>
    ''' All four SalLong arguments are ByRef and are filled by ISalScrollBar.GetRange;
    ''' ScrollSetRange further down takes four values as plain Long instead.
    ''' </summary>
    <Description("Get the current position of the scroll object.")> _
    Public Shared Function ScrollGetRange(ByVal obj As ISalWindow, ByRef arg1 As SalLong, ByRef arg2 As SalLong, ByRef arg3 As SalLong, ByRef arg4 As SalLong) As Boolean
      If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "ScrollGetRange", "Object is null", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      If TypeOf obj Is ISalScrollBar = False Then
        SalTrace.WriteLine("SalWin", "ScrollGetRange", "Object is not the correct type", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      Return CType(obj, ISalScrollBar).GetRange(arg1, arg2, arg3, arg4)
    End Function

    ''' <summary>
    ''' Takes the position as a SalLong passed by value and forwards it to ISalScrollBar.SetPos.
    ''' </summary>
    <Description("Set the current position of a scroll object.")> _
    Public Shared Function ScrollSetPos(ByVal obj As ISalWindow, ByVal arg1 As SalLong) As Boolean
      If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "ScrollSetPos", "Object is null", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      If TypeOf obj Is ISalScrollBar = False Then
        SalTrace.WriteLine("SalWin", "ScrollSetPos", "Object is not the correct type", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      Return CType(obj, ISalScrollBar).SetPos(arg1)
    End Function

    ''' <summary>
    ''' The four Long values are forwarded in order to ISalScrollBar.SetRange, and its Boolean is
    ''' returned.
    ''' </summary>
    <Description("Set the current position of a scroll object.")> _
    Public Shared Function ScrollSetRange(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As Long, ByVal arg3 As Long, ByVal arg4 As Long) As Boolean
      If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "ScrollSetRange", "Object is null", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      If TypeOf obj Is ISalScrollBar = False Then
        SalTrace.WriteLine("SalWin", "ScrollSetRange", "Object is not the correct type", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      Return CType(obj, ISalScrollBar).SetRange(arg1, arg2, arg3, arg4)
    End Function

#End Region

#Region "Send Message"

    ''' <summary>
    ''' Requires ISalParentWindow, because the children are reached through that interface; arg2 and
    ''' arg3 are typed Object, so any message parameters pass through without conversion.
    ''' </summary>
    <Description("Send a message to all windows object children.")> _
    Public Shared Function SendMsgToChildren(ByVal obj As ISalWindow, ByVal arg1 As Long, ByVal arg2 As Object, ByVal arg3 As Object) As Boolean
      If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "SendMsgToChildren", "Object is null", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      If TypeOf obj Is ISalParentWindow = False Then
        SalTrace.WriteLine("SalWin", "SendMsgToChildren", "Object is not the correct type", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      Return CType(obj, ISalParentWindow).SendMsgToChildren(arg1, arg2, arg3)
    End Function

#End Region

    ''' <summary>
    ''' The page index idx is forwarded to ISalTopLevelWindow.SetActiveRibbonPage; a window that is
    ''' not top-level gets False, just as a null window does.
    ''' </summary>
    Public Shared Function SetActiveRibbonPage(ByVal obj As ISalWindow, ByVal idx As Long) As Boolean
      If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "SetActiveRibbonPage", "Object is null", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      If TypeOf obj Is ISalTopLevelWindow = False Then
        SalTrace.WriteLine("SalWin", "ISalTopLevelWindow", "Object is not the correct type", Diagnostics.TraceLevel.Warning)
        Return False
      End If

      Return CType(obj, ISalTopLevelWindow).SetActiveRibbonPage(idx)
    End Function

#End Region

  End Class

End Namespace
