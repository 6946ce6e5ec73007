Imports System.ComponentModel
Imports System.Data.Odbc
Imports System.Data.SqlTypes
Imports System.Drawing.Image
Imports System.Math
Imports System.IO

Imports Elmerio.TD.Runtime.Database
Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Windows
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports Elmerio.TD.Runtime.Wpf.Windows
Imports Elmerio.TD.Runtime.Automation

Namespace Flat
Partial Public NotInheritable Class SalWin

'FmtSetParmInt
#Region "Method: FmtSetParmInt(ByVal obj As Windows.ISalWindow, ByVal arg1 As Long, ByVal arg2 As Long) As Boolean"
''' <summary>
''' Applies Input and Output Mask information to a field and sets the field’s data type without affecting the number of decimal places in the field.
''' </summary>
''' <param name="obj">The field that you want to apply the mask to. </param>
''' <param name="arg1">The Input Mask used to limit what the user can enter into the field.<p/>
'''         Standard SAL Input Masks:<p/>
'''         @N——————» Currency<p/>
'''         #——————» Integer<p/>
'''         A——————» Alphabetic<p/>
'''         ?——————» Alphabetic Lowercase<p/>
'''         L——————» Alphabetic Uppercase<p/>
'''         C——————» Alphanumeric<p/>
'''         %——————» Alphanumeric Lowercase<p/>
'''         U——————» Alphanumeric Uppercase<p/>
'''         9——————» Number<p/>
'''         ~——————» Point<p/>
'''         R——————» Read-only<p/>
'''         X——————» User Defined<p/>
'''         Z——————» Numbers with Zeroes</param>
''' <param name="arg2">The output mask establish the format in which the data will display in the field.<p/>
'''         Standard SAL Output Masks:<p/>
'''         |DateTime| ——————» Sets control to accept DateTime data<p/>
'''         |D[Style]| ——————» Sets control to accept dates<p/>
'''             Styles<p/>
'''             Style          Description          Output Example<p/>
'''             p1             m/d/y        5/5/25<p/>
'''             p2             mm/dd/yy         05/05/25<p/>
'''             p3             mm/dd/yyyy           05/05/2005<p/>
'''             p4             dd/mm/yy         05/05/25<p/>
'''             p5             dd/mm/yyyy           05/05/2005<p/>
'''             p6             yy/mm/dd         25/05/05<p/>
'''             p7             yyyy-mm-dd           2005-05-05<p/>
'''              p8             d-Mmm-yy         5-May-25<p/>
'''             p9             d-Mmm-yyyy           5-May-2005<p/>
'''             p10            Mmm-d-yy         May-5-25<p/>
'''             p11            Mmm-d-yyyy           May-5-2005<p/>
'''             p12            yy-Mmm-d         25-May-5<p/>
'''             p13            yyyy-Mmm-d           2005-May-5<p/>
'''             p21            m/d/yyyy         5/5/2005<p/>
'''             p22            d/m/yyyy         5/5/2005<p/>
'''             p23            yyyy/m/d         2005/5/5<p/>
'''     <p/>|T[Style]| ——————» Sets control to accept times<p/>
'''             Style        Description        Output Example<p/>
'''             p1           hh:mm            02:01<p/>
'''             p2           hh.mm.ss         02.01.12<p/>
'''             p3           hh:mm.ss         02:01.12<p/>
'''             p4           h:mm             2:01<p/>
'''             p21          hh:mm AA         02:01 PM<p/>
'''             p22          hh.mm.ss AA      02.01.12 PM<p/>
'''             p23          hh:mm.ss AA      02:01.12 PM<p/>
'''             p24          h:mm AA          2:01 PM<p/>
'''     <p/>|TS[Style]| ——————» Sets control to accept time and seconds (can be used with |24|)<p/>
'''             Style        Description        Output Example<p/>
'''             p1           h:mm:ss          02:01:12<p/>
'''             p2           h:mm:ss AA       02:01:12 PM<p/>
'''     <p/>|TSq[Style]| ——————» Sets control to accept time, seconds, quarter seconds (can be used with |24|)<p/>
'''             Style        Description        Output Example<p/>
'''             p1           h:mm:ss.q            02:01:12.7<p/>
'''             p2           h:mm:ss.q AA              02:01:12.7 PM<p/>
'''     <p/>|TSc[Style]| ——————» Sets control to accept time, seconds, centiseconds (can be used with |24|)<p/>
'''             Sytle        Description        Output Example<p/>
'''             p1           h:mm:ss.cc           02:01:12.73<p/>
'''             p2           h:mm:ss.cc AA            02:01:12.73 PM<p/>
'''    <p/> |Tq[Style]| ——————» Sets control to accept time, quarter seconds (can be used with |24|)<p/>
'''             Style       Description         Output Example<p/>
'''             p1          h:mm.q AA               02:01.7 PM<p/>
'''             p2          h:mm.q              02:01.7<p/>
'''    <p/> |Tc[Style]| ——————» Sets control to accept time, centiseconds (can be used with |24|)<p/>
'''             Style       Description         Output Example<p/>
'''             p1          h:mm.cc AA              02:01.73 PM<p/>
'''             p2          h:mm.cc             02:01.73<p/>
'''   <p/>  |24| ——————» Sets control to accept times in 24-hour format<p/>
'''     <p/>|\n| ——————» Empty string. Controls are unmasked and display their default format.</param>
Public Shared Function FmtSetParmInt(ByVal obj As Windows.ISalWindow, ByVal arg1 As Long, ByVal arg2 As Long) As Boolean
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "FmtSetParmInt", "Object is null", TraceLevel.Warning)
        Return False
    End If

    If Not TypeOf obj Is Windows.ISalField Then
        SalTrace.WriteLine("SalWin", "FmtSetParmInt", "Object is not the correct type", TraceLevel.Warning)
        Return False
    End If

    Return False
End Function
#End Region
'End Method: Public Function FmtSetParmInt(ByVal obj As Windows.ISalWindow, ByVal arg1 As Long, ByVal arg2 As Long) As Boolean

'FmtSetParmStr
#Region "Method: FmtSetParmStr(ByVal obj As Windows.ISalWindow, ByVal arg1 As Long, ByVal arg2 As String) As Boolean"
''' <summary>
''' Applies Input and Output Mask information to a field and sets the field’s data type to number and sets the field’s decimal places to the specified value (arg2).
''' </summary>
''' <param name="obj">The field that you want to apply the mask to. </param>
''' <param name="arg1">The Input Mask used to limit what the user can enter into the field.<p/>
'''         Standard SAL Input Masks:<p/>
'''         @N——————» Currency<p/>
'''         #——————» Integer<p/>
'''         A——————» Alphabetic<p/>
'''         ?——————» Alphabetic Lowercase<p/>
'''         L——————» Alphabetic Uppercase<p/>
'''         C——————» Alphanumeric<p/>
'''         %——————» Alphanumeric Lowercase<p/>
'''         U——————» Alphanumeric Uppercase<p/>
'''         9——————» Number<p/>
'''         ~——————» Point<p/>
'''         R——————» Read-only<p/>
'''         X——————» User Defined<p/>
'''         Z——————» Numbers with Zeroes</param>
''' <param name="arg2">The output mask establish the format in which the data will display in the field.<p/>
'''         Standard SAL Output Masks:<p/>
'''         |DateTime| ——————» Sets control to accept DateTime data<p/>
'''         |D[Style]| ——————» Sets control to accept dates<p/>
'''             Styles<p/>
'''             Style          Description          Output Example<p/>
'''             p1             m/d/y        5/5/25<p/>
'''             p2             mm/dd/yy         05/05/25<p/>
'''             p3             mm/dd/yyyy           05/05/2005<p/>
'''             p4             dd/mm/yy         05/05/25<p/>
'''             p5             dd/mm/yyyy           05/05/2005<p/>
'''             p6             yy/mm/dd         25/05/05<p/>
'''             p7             yyyy-mm-dd           2005-05-05<p/>
'''              p8             d-Mmm-yy         5-May-25<p/>
'''             p9             d-Mmm-yyyy           5-May-2005<p/>
'''             p10            Mmm-d-yy         May-5-25<p/>
'''             p11            Mmm-d-yyyy           May-5-2005<p/>
'''             p12            yy-Mmm-d         25-May-5<p/>
'''             p13            yyyy-Mmm-d           2005-May-5<p/>
'''             p21            m/d/yyyy         5/5/2005<p/>
'''             p22            d/m/yyyy         5/5/2005<p/>
'''             p23            yyyy/m/d         2005/5/5<p/>
'''     <p/>|T[Style]| ——————» Sets control to accept times<p/>
'''             Style        Description        Output Example<p/>
'''             p1           hh:mm            02:01<p/>
'''             p2           hh.mm.ss         02.01.12<p/>
'''             p3           hh:mm.ss         02:01.12<p/>
'''             p4           h:mm             2:01<p/>
'''             p21          hh:mm AA         02:01 PM<p/>
'''             p22          hh.mm.ss AA      02.01.12 PM<p/>
'''             p23          hh:mm.ss AA      02:01.12 PM<p/>
'''             p24          h:mm AA          2:01 PM<p/>
'''     <p/>|TS[Style]| ——————» Sets control to accept time and seconds (can be used with |24|)<p/>
'''             Style        Description        Output Example<p/>
'''             p1           h:mm:ss          02:01:12<p/>
'''             p2           h:mm:ss AA       02:01:12 PM<p/>
'''     <p/>|TSq[Style]| ——————» Sets control to accept time, seconds, quarter seconds (can be used with |24|)<p/>
'''             Style        Description        Output Example<p/>
'''             p1           h:mm:ss.q            02:01:12.7<p/>
'''             p2           h:mm:ss.q AA              02:01:12.7 PM<p/>
'''     <p/>|TSc[Style]| ——————» Sets control to accept time, seconds, centiseconds (can be used with |24|)<p/>
'''             Sytle        Description        Output Example<p/>
'''             p1           h:mm:ss.cc           02:01:12.73<p/>
'''             p2           h:mm:ss.cc AA            02:01:12.73 PM<p/>
'''    <p/> |Tq[Style]| ——————» Sets control to accept time, quarter seconds (can be used with |24|)<p/>
'''             Style       Description         Output Example<p/>
'''             p1          h:mm.q AA               02:01.7 PM<p/>
'''             p2          h:mm.q              02:01.7<p/>
'''    <p/> |Tc[Style]| ——————» Sets control to accept time, centiseconds (can be used with |24|)<p/>
'''             Style       Description         Output Example<p/>
'''             p1          h:mm.cc AA              02:01.73 PM<p/>
'''             p2          h:mm.cc             02:01.73<p/>
'''   <p/>  |24| ——————» Sets control to accept times in 24-hour format<p/>
'''     <p/>|\n| ——————» Empty string. Controls are unmasked and display their default format.</param>
Public Shared Function FmtSetParmStr(ByVal obj As Windows.ISalWindow, ByVal arg1 As Long, ByVal arg2 As String) As Boolean
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "FmtSetParmStr", "Object is null", TraceLevel.Warning)
        Return False
    End If

    If Not TypeOf obj Is Windows.ISalField Then
        SalTrace.WriteLine("SalWin", "FmtSetParmStr", "Object is not the correct type", TraceLevel.Warning)
        Return False
    End If

    Return False
End Function
#End Region
'End Method: Public Function FmtSetParmStr(ByVal obj As Windows.ISalWindow, ByVal arg1 As Long, ByVal arg2 As String) As Boolean

'FmtStrToField
#Region "Method: FmtStrToField(ByVal obj As Windows.ISalWindow, ByVal arg1 As String, ByVal arg2 As Boolean) As Boolean"
''' <summary>
''' Applies the output mask to a string and displays the resulting string in the field to which the output mask is applied.
''' </summary>
''' <param name="obj">The field where the formatted data is placed.</param>
''' <param name="arg1">The string you want formatted based upon the output mask.</param>
''' <param name="arg2">If This parameter is TRUE, the text in the EDIT control is formatted according to the control’s current format. If this parameter is FALSE, the text in the EDIT control is formatted according to the control’s default format.</param>
Public Shared Function FmtStrToField(ByVal obj As Windows.ISalWindow, ByVal arg1 As String, ByVal arg2 As Boolean) As Boolean
    ' Only ISalField windows accept formatted text. Both guards return False before the field is
    ' touched, so its current text stays as it was.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "FmtStrToField", "Object is null", TraceLevel.Warning)
        Return False
    End If

    If Not TypeOf obj Is Windows.ISalField Then
        SalTrace.WriteLine("SalWin", "FmtStrToField", "Object is not the correct type", TraceLevel.Warning)
        Return False
    End If

    ' The cast cannot fail here because the TypeOf check above has already confirmed ISalField.
    ' arg2 is passed straight on to select the current or the default format.
    Return DirectCast(obj, Windows.ISalField).StrToField(arg1, arg2)
End Function
#End Region
'End Method: Public Function FmtStrToField(ByVal obj As Windows.ISalWindow, ByVal arg1 As String, ByVal arg2 As Boolean) As Boolean

'FmtUnmaskInput
#Region "Method: FmtUnmaskInput(ByVal obj As Windows.ISalWindow, ByRef arg1 As String) As Boolean"
''' <summary>
''' Strips the output mask from data and copies the resulting string into an item.
''' </summary>
''' <param name="arg1">The item where the stripped data is placed.</param>
Public Shared Function FmtUnmaskInput(ByVal obj As Windows.ISalWindow, ByRef arg1 As String) As Boolean
    ' On either guard arg1 keeps the caller's value, because UnmaskInput is never reached. Only
    ' ISalField windows carry a mask to strip.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "FmtUnmaskInput", "Object is null", TraceLevel.Warning)
        Return False
    End If

    If Not TypeOf obj Is Windows.ISalField Then
        SalTrace.WriteLine("SalWin", "FmtUnmaskInput", "Object is not the correct type", TraceLevel.Warning)
        Return False
    End If

    Return DirectCast(obj, Windows.ISalField).UnmaskInput(arg1)
End Function
#End Region
'End Method: Public Function FmtUnmaskInput(ByVal obj As Windows.ISalWindow, ByRef arg1 As String) As Boolean

'FmtValidateField
#Region "Method: FmtValidateField(ByVal obj As Windows.ISalWindow, ByVal arg1 As Long) As Boolean"
''' <summary>
''' Takes a window for which an input mask has been defined, and checks to see if the value meets the criteria of  the input mask.
''' </summary>
''' <param name="obj">The window to be checked.</param>
''' <param name="arg1">An optional parameter that performs the same function as the "Fill Character" Config item . The "Fill Character" is applied to the parts of the input mask that contain the "#" character. By default, the config item is turned on to NOT apply any character. In windows applications, for text boxes, the function applies the character in the "Fill Character" config item to the field parts of the mask.<p/>
'''     <p/>[0] ——»DO NOT define a new fill character<p/>
'''     <p/>[1] ——»DO define a new fill character</param>
Public Shared Function FmtValidateField(ByVal obj As Windows.ISalWindow, ByVal arg1 As Long) As Boolean
    ' Returns False for a null or non-field window, the same result a value that fails its input
    ' mask gives.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "FmtValidateField", "Object is null", TraceLevel.Warning)
        Return False
    End If

    If Not TypeOf obj Is Windows.ISalField Then
        SalTrace.WriteLine("SalWin", "FmtValidateField", "Object is not the correct type", TraceLevel.Warning)
        Return False
    End If

    ' arg1 is passed on unchanged as a Long. The doc lists 0 and 1 as its meaningful values.
    Return DirectCast(obj, Windows.ISalField).ValidateField(arg1)
End Function
#End Region
'End Method: Public Function FmtValidateField(ByVal obj As Windows.ISalWindow, ByVal Arg1 As Long) As Boolean

'FontSet
#Region "Method: FontSet(ByVal obj As Windows.ISalWindow, ByVal arg1 As String, ByVal arg2 As Long, ByVal arg3 As Long) As Boolean"
''' <summary>
''' Sets the font characteristics for the specified control.
''' </summary>
''' <param name="obj">The destination control.</param>
''' <param name="arg1">The name of the font.<p/>
''' Supported fonts include: Arial, Courier, Courier New, CG_TimesA, CG_TimesA_Bold, CG_TimesA_BoldItalic, CG_TimesA_Italic, Garamond, Symbol, Times New Roman, Wingdings, and any other font installed on your computer.</param>
''' <param name="arg2">The font size, in points.</param>
''' <param name="arg3">Specifies whether the font is bold.<p/>
'''     <p/>[0] ——»Ignored and default is used.<p/>
'''         <p/>[1] ——»Not bold<p/>
'''             <p/>[700] ——»Bold </param>
Public Shared Function FontSet(ByVal obj As Windows.ISalWindow, ByVal arg1 As String, ByVal arg2 As Long, ByVal arg3 As Long) As Boolean
    ' No type check is made, because FontSet is defined on every ISalWindow. Font name, size and
    ' weight are passed to the window exactly as given.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "FontSet ", "Object is null", TraceLevel.Warning)
        Return False
    Else
        Return obj.FontSet(arg1, arg2, arg3)
    End If
End Function
#End Region
'End Method: Public Function FontSet(ByVal obj As Windows.ISalWindow, ByVal arg1 As String, ByVal arg2 As Long, ByVal arg3 As Long) As Boolean

'FormUnitsToPixels
#Region "Method: FormUnitsToPixels(ByVal obj As Windows.ISalWindow, ByVal arg1 As Decimal, ByVal arg2 As Boolean) As Long"
''' <summary>
''' Converts Form Units into Pixels.
''' </summary>
''' <param name="obj">The window to be converted.</param>
''' <param name="arg1">Form Units to be converted.</param>
''' <param name="arg2">Selects direction of conversion to or from Form Unit.<p/>
'''     <p/>[TRUE] ——»Convert Pixels to Form Unit.<p/>
'''     <p/>[FALSE] ——»Convert Form Unit to Pixels.</param>
''' <returns>The number of pixels to the converted Form Unit width.</returns>
Public Shared Function FormUnitsToPixels(ByVal obj As Windows.ISalWindow, ByVal arg1 As Decimal, ByVal arg2 As Boolean) As Long
    ' No type check is made beyond null, because every ISalWindow exposes FormUnitsToPixels. The
    ' conversion direction is chosen by arg2 and left to the window itself.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "FormUnitsToPixels", "Object is null", TraceLevel.Warning)
        ' In a Long function Return Nothing gives 0. A missing window therefore converts any input
        ' to 0, whichever direction arg2 selects.
        Return Nothing
    End If

    Return obj.FormUnitsToPixels(arg1, arg2)
End Function
#End Region
'End Method: Public Function FormUnitsToPixels(ByVal obj As Windows.ISalWindow, ByVal arg1 As Decimal, ByVal arg2 As Boolean) As Long

'GetDataType
#Region "Method: GetDataType(ByVal obj As Windows.ISalWindow) As Long"
''' <summary>
''' Returns the current data type of a field.
''' </summary>
''' <param name="obj">The window to return data type for.</param>
Public Shared Function GetDataType(ByVal obj As Windows.ISalWindow) As Long
    ' Both guards return 0, because Nothing converts to 0 for a Long return type. A null or
    ' non-field window thus reports data type 0.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "GetDataType", "Object is null", TraceLevel.Warning)
        Return Nothing
    End If

    If Not TypeOf obj Is Windows.ISalField Then
        SalTrace.WriteLine("SalWin", "GetDataType", "Object is not the correct type", TraceLevel.Warning)
        Return Nothing
    End If

    Return DirectCast(obj, Windows.ISalField).DataType
End Function
#End Region
'End Method: Public Function GetDataType(ByVal obj As Windows.ISalWindow) As Long

'GetDefButton
#Region "Method: GetDefButton(ByVal obj As Windows.ISalWindow) As Windows.SalButton"
''' <summary>
''' Retrieves the default pushbutton in a dialog box or window.
''' </summary>
''' <param name="obj">The window to be referenced.</param>
''' <returns>A reference to the default button item.</returns>
Public Shared Function GetDefButton(ByVal obj As Windows.ISalWindow) As Windows.SalButton
    ' Only ISalParentWindow can own a default button. A null or other window yields Nothing, so
    ' callers must test the result before using it.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "GetDefButton", "Object is null", TraceLevel.Warning)
        Return Nothing
    End If

    If Not TypeOf obj Is Windows.ISalParentWindow Then
        SalTrace.WriteLine("SalWin", "GetDefButton", "Object is not the correct type", TraceLevel.Warning)
        Return Nothing
    End If

    Return DirectCast(obj, Windows.ISalParentWindow).GetDefButton
End Function
#End Region
'End Method: Public Function GetDefButton(ByVal obj As Windows.ISalWindow) As Windows.SalButton

'GetFirstChild
#Region "Method: GetFirstChild(ByVal obj As Windows.ISalWindow, ByVal arg1 As Long) As Windows.ISalWindow"
''' <summary>
''' Returns the first child of a window or control.
''' </summary>
''' <param name="obj">The window that contains the children, or the control that contains the child controls.</param>
''' <param name="arg1">Signifies the type of windows or controls to return.<p/>
'''     <p/>[0] ——»Return all child windows and controls.<p/>
'''     <p/>[1] ——»Return only the list of child items.</param>
''' <returns>A reference to the child window or control.</returns>
Public Shared Function GetFirstChild(ByVal obj As Windows.ISalWindow, ByVal arg1 As Long) As Windows.ISalWindow
    ' Only ISalParentWindow can own children. A null or other window yields Nothing, which callers
    ' must test before walking the child list.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "GetFirstChild", "Object is null", TraceLevel.Warning)
        Return Nothing
    End If

    If Not TypeOf obj Is Windows.ISalParentWindow Then
        SalTrace.WriteLine("SalWin", "GetFirstChild", "Object is not the correct type", TraceLevel.Warning)
        Return Nothing
    End If

    ' arg1 is passed on unchanged. The doc lists 0 for all children and 1 for child items only.
    Return DirectCast(obj, Windows.ISalParentWindow).GetFirstChild(arg1)
End Function
#End Region
'End Method: Public Function GetFirstChild(ByVal obj As Windows.ISalWindow, ByVal arg1 As Long) As Windows.ISalWindow

'GetItemName
#Region "Method: GetItemName(ByVal obj As Windows.ISalWindow, ByRef arg1 As String) As Boolean"
''' <summary>
''' Obtains the name of the item or control as defined in the PAM file.
''' </summary>
''' <param name="obj">The item or control you want the name of.</param>
''' <param name="arg1">The variable to receive the item or control’s name.</param>
Public Shared Function GetItemName(ByVal obj As Windows.ISalWindow, ByRef arg1 As String) As Boolean
    ' Returns False on a null window and leaves arg1 as the caller passed it. Any non-null window
    ' reaches GetItemName.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "GetItemName", "Object is null", TraceLevel.Warning)
        Return False
    End If

    If Not TypeOf obj Is Windows.ISalWindow Then
        SalTrace.WriteLine("SalWin", "GetItemName", "Object is not the correct type", TraceLevel.Warning)
        Return False
    End If

    Return obj.GetItemName(arg1)
End Function
#End Region
'End Method: Public Function GetItemName(ByVal obj As Windows.ISalWindow, ByRef arg1 As String) As Boolean

'GetMaxDataLength
#Region "Method: GetMaxDataLength(ByVal obj As Windows.ISalWindow) As Long"
''' <summary>
''' Returns the maximum length of data that can be typed into a field.
''' </summary>
''' <param name="obj">The field to reference.</param>
Public Shared Function GetMaxDataLength(ByVal obj As Windows.ISalWindow) As Long
    ' Both guards return 0 (Nothing as Long), so a null or non-field window reports a maximum
    ' length of 0.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "GetMaxDataLength", "Object is null", TraceLevel.Warning)
        Return Nothing
    End If

    If Not TypeOf obj Is Windows.ISalField Then
        SalTrace.WriteLine("SalWin", "GetMaxDataLength", "Object is not the correct type", TraceLevel.Warning)
        Return Nothing
    End If

    Return DirectCast(obj, Windows.ISalField).MaxDataLength
End Function
#End Region
'End Method: Public Function GetMaxDataLength(ByVal obj As Windows.ISalWindow) As Long

'GetNextChild
#Region "Method: GetNextChild(ByVal obj As Windows.ISalWindow, ByVal arg1 As Long) As Windows.ISalWindow"
''' <summary>
''' Returns the next child of the window or control.
''' </summary>
''' <param name="obj">The window or control that contains the children.</param>
''' <param name="arg1">The type of children to return.<p/>
'''     <p/>[0] ——»The next child window or control.<p/>
'''     <p/>[1] ——»The next child list.</param>
Public Shared Function GetNextChild(ByVal obj As Windows.ISalWindow, ByVal arg1 As Long) As Windows.ISalWindow
    ' Unlike GetFirstChild, there is no ISalParentWindow check here. GetNextChild is called on any
    ' non-null window, and only null returns Nothing.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "GetNextChild", "Object is null", TraceLevel.Warning)
        Return Nothing
    End If

    Return obj.GetNextChild(arg1)
End Function
#End Region
'End Method: Public Function GetNextChild(ByVal obj As Windows.ISalWindow, ByVal arg1 As Long) As Windows.ISalWindow

'GetControlType
#Region "Method: GetControlType(ByVal obj As Windows.ISalWindow) As Long"
''' <summary>
''' Returns the control type.
''' </summary>
''' <param name="obj">The control to be checked.</param>
''' <returns>
''' <p/>[BTN_PUSH] ——»Push button
''' <p/>[BTN_RADIO] ——»Radio button
''' <p/>[BTN_OPTION] ——»Option button
''' <p/>[FIELD] ——»Field
''' <p/>[TEXTBOX] ——»Text box
''' <p/>[LISTBOX] ——»List box
''' <p/>[PICTURE] ——»Picture button
''' <p/>[WINDOW] ——»Window
''' <p/>[CONTAINER] ——»Group box
''' <p/>[CURSELFLD] ——»Cursor select field
''' <p/>[EXTERNAL] ——»External control
''' <p/>[FORM] ——»Form
''' <p/>[REPORT] ——»Report
''' <p/>[CHECKBOX] ——»Check box
''' </returns>
Public Shared Function GetControlType(ByVal obj As Windows.ISalWindow) As Long
    ' A null window returns 0 (Nothing as Long). Every non-null argument already has the declared
    ' ISalWindow type, so ControlType is read for any window that exists.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "GetControlType", "Object is null", TraceLevel.Warning)
        Return Nothing
    End If

    If Not TypeOf obj Is Windows.ISalWindow Then
        SalTrace.WriteLine("SalWin", "GetControlType", "Object is not the correct type", TraceLevel.Warning)
        Return Nothing
    End If

    Return obj.ControlType
End Function
#End Region
'End Method: Public Function GetControlType(ByVal obj As Windows.ISalWindow) As Long

'GetWindowLabel
#Region "Method: GetWindowLabel(ByVal obj As Windows.ISalWindow) As Windows.ISalWindow"
''' <summary>
''' Retrieves the window handle of a LABEL (prompt), based on the window handle of an associated control. Although this function provides a way to associate a LABEL with an arbitrary control, it is normally used to find the label for a text box or an edit control.
''' </summary>
''' <param name="obj">The window handle of a static text control or pushbutton.</param>
''' <returns>The window handle of the LABEL (prompt) for which the window handle is used to retrieve the label.</returns>
Public Shared Function GetWindowLabel(ByVal obj As Windows.ISalWindow) As Windows.ISalWindow
    ' A label is looked up only for ISalControl windows. A null or other window yields Nothing
    ' rather than a label window.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "GetWindowLabel", "Object is null", TraceLevel.Warning)
        Return Nothing
    End If

    If Not TypeOf obj Is Windows.ISalControl Then
        SalTrace.WriteLine("SalWin", "GetWindowLabel", "Object is not the correct type", TraceLevel.Warning)
        Return Nothing
    End If

    Return DirectCast(obj, Windows.ISalControl).GetWindowLabel
End Function
#End Region
'End Method: Public Function GetWindowLabel(ByVal obj As Windows.ISalWindow) As Windows.ISalWindow

'GetWindowLabelText
#Region "Method: GetWindowLabelText(ByVal obj as Windows.ISalWindow, ByRef arg1 as string, ByVal arg2 as long) As Long"
''' <summary>
''' Retrieves a label (prompt) for a control.
''' </summary>
''' <param name="obj">The window that contains the label.</param>
''' <param name="arg1">The variable to receive the label.</param>
''' <param name="arg2">The maximum length of the label.</param>
''' <returns>[0] ——»Error occurred.
''' <p/>[1] ——»Success.</returns>
Public Shared Function GetWindowLabelText(ByVal obj As Windows.ISalWindow, ByRef arg1 As String, ByVal arg2 As Long) As Long
    ' Both guards return 0 (Nothing as Long), which the return values above define as an error.
    ' arg1 is left exactly as the caller passed it because nothing is assigned before returning.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "GetWindowLabelText", "Object is null", TraceLevel.Warning)
        Return Nothing
    End If

    If Not TypeOf obj Is Windows.ISalControl Then
        SalTrace.WriteLine("SalWin", "GetWindowLabelText", "Object is not the correct type", TraceLevel.Warning)
        Return Nothing
    End If

    ' arg2 is handed on as the length limit, and arg1 is passed ByRef so GetControlLabelText can
    ' set it.
    Return DirectCast(obj, Windows.ISalControl).GetControlLabelText(arg1, arg2)
End Function
#End Region
'End Method: Public Function GetWindowLabelText(ByVal obj as Windows.ISalWindow, ByRef arg1 as string, ByVal arg2 as long) As Long

'GetWindowLoc
#Region "Method: GetWindowLoc(ByVal obj As Windows.ISalWindow, ByRef arg1 As SalDecimal, ByRef arg2 As SalDecimal) As Boolean"
''' <summary>
''' Deprecated. Use GetWindowX and GetWindowY instead.<p/>
''' Retrieves the coordinates of the upper-left corner of a window.
''' </summary>
''' <param name="obj">The window (or dialog box) for which to obtain the coordinates.</param>
''' <param name="arg1">The variable to receive the x-axis location, in the current Elmerio unit of measurement.</param>
''' <param name="arg2">The variable to receive the y-axis location, in the current Elmerio unit of measurement.</param>
Public Shared Function GetWindowLoc(ByVal obj As Windows.ISalWindow, ByRef arg1 As SalDecimal, ByRef arg2 As SalDecimal) As Boolean
    ' On a null window arg1 and arg2 keep the caller's values, because the method returns before
    ' GetLocation can assign them. No type check is made, since GetLocation is defined on every
    ' ISalWindow.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "GetWindowLoc", "Object is null", TraceLevel.Warning)
        Return False
    End If

    Return obj.GetLocation(arg1, arg2)
End Function
#End Region
'End Method: Public Function GetWindowLoc(ByVal obj As Windows.ISalWindow, ByRef arg1 As SalDecimal, ByRef arg2 As SalDecimal) As Boolean

'GetWindowSize
#Region "Method: GetWindowSize(ByVal obj As Windows.ISalWindow, ByRef arg1 As SalDecimal, ByRef arg2 As SalDecimal) As Boolean"
''' <summary>
''' Gets the size of a window.
''' </summary>
''' <param name="obj">The window for which to find the dimensions.</param>
''' <param name="arg1">The variable to receive the width, in the current Elmerio unit of measurement.</param>
''' <param name="arg2">The variable to receive the height, in the current Elmerio unit of measurement.</param>
Public Shared Function GetWindowSize(ByVal obj As Windows.ISalWindow, ByRef arg1 As SalDecimal, ByRef arg2 As SalDecimal) As Boolean
    ' On a null window arg1 and arg2 keep the caller's values, because the method returns before
    ' GetSize can assign them. No type check is made, since GetSize is defined on every
    ' ISalWindow.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "GetWindowSize", "Object is null", TraceLevel.Warning)
        Return False
    End If

    Return obj.GetSize(arg1, arg2)
End Function
#End Region
'End Method: Public Function GetWindowSize(ByVal obj As Windows.ISalWindow, ByRef arg1 As SalDecimal, ByRef arg2 As SalDecimal) As Boolean

'GetWindowState
#Region "Method: GetWindowState(ByVal obj As Windows.ISalWindow) As Long"
''' <summary>
''' Retrieves the window state ( minimized, maximized, or restored).
''' </summary>
''' <param name="obj">The window to be checked.</param>
''' <returns>[1] ——»Restored.
''' <p/>[2] ——»Minimized.
''' <p/>[3] ——»Maximized.</returns>
Public Shared Function GetWindowState(ByVal obj As Windows.ISalWindow) As Long
    ' A null window reports 1, which the return values above list as Restored, rather than an
    ' error value. Callers see an ordinary-looking state, and only the trace shows that the window
    ' was missing.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "GetWindowState", "Object is null", TraceLevel.Warning)
        Return 1
    End If

    Return obj.GetState
End Function
#End Region
'End Method: Public Function GetWindowState(ByVal obj As Windows.ISalWindow) As Long

'GetWindowText
#Region "Method: GetWindowText(ByVal obj As Windows.ISalWindow, ByRef arg1 As String, ByVal arg2 As Long) As Long"
''' <summary>
''' Retrieves the title bar text, label text, or edit line text of a window or control.
''' </summary>
''' <param name="obj">The window handle of the window or control containing the required text.</param>
''' <param name="arg1">The variable to receive the current window text.</param>
''' <param name="arg2">The maximum number of characters in the variable, to be copied to the buffer.</param>
Public Shared Function GetWindowText(ByVal obj As Windows.ISalWindow, ByRef arg1 As String, ByVal arg2 As Long) As Long
    ' The guard returns 0 (Nothing as Long) and leaves arg1 holding whatever the caller passed,
    ' because nothing is assigned to it before returning.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "GetWindowText", "Object is null", TraceLevel.Warning)
        Return Nothing
    End If

    ' arg2 caps the number of characters copied into arg1. Both are handed to the window's GetText
    ' unchanged.
    Return obj.GetText(arg1, arg2)
End Function
#End Region
'End Method: Public Function GetWindowText(ByVal obj As Windows.ISalWindow, ByRef arg1 As String, ByVal arg2 as long) As Long

'HideWindow
#Region "Method: HideWindow(ByVal obj As Windows.ISalWindow) As Boolean"
''' <summary>
''' Hides a window or control.
''' </summary>
''' <param name="obj">The window or control to be hidden.</param>
Public Shared Function HideWindow(ByVal obj As Windows.ISalWindow) As Boolean
    ' Only null is rejected. Any other window is hidden by clearing Visible, and True is returned
    ' without checking the result.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "HideWindow", "Object is null", TraceLevel.Warning)
        Return False
    End If

    ' Clearing Visible is the whole operation. Unlike HideWindowAndLabel, any label belonging to
    ' the window is not hidden here.
    obj.Visible = False

    Return True
End Function
#End Region
'End Method: Public Function HideWindow(ByVal obj As Windows.ISalWindow) As Boolean

'HideWindowAndLabel
''' <summary>
''' Hides a window and its label.
''' </summary>
''' <param name="obj">The window or control to be hidden.</param>
Public Shared Function HideWindowAndLabel(ByVal obj As Windows.ISalWindow) As Boolean
    ' Accepts either a Form or an ISalControl. Any other window is logged as the wrong type and
    ' returns False, and a null window returns False. Nothing is hidden in either case.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "HideWindowAndLabel", "Object is null", TraceLevel.Warning)
        Return False
    End If

    ' Forms are tested before the ISalControl check so that a Form never reaches
    ' HideControlAndLabel, even if it also implements ISalControl. A Form only has its Visible
    ' flag cleared and the call reports True without touching any label. Moving this test below
    ' the ISalControl check would send a Form that is also a control down the label path instead.
    If TypeOf obj Is Wpf.Emulation.Form Then
        DirectCast(obj, Wpf.Emulation.Form).Visible = False
        Return True
    End If

    If Not TypeOf obj Is Windows.ISalControl Then
        SalTrace.WriteLine("SalWin", "HideWindowAndLabel", "Object is not the correct type", TraceLevel.Warning)
        Return False
    End If

    Return DirectCast(obj, Windows.ISalControl).HideControlAndLabel
End Function

'InvalidateWin
#Region "Method: InvalidateWindow(ByVal obj As Windows.ISalWindow) As Boolean"
''' <summary>
''' Updates the visible portion of a window.
''' </summary>
''' <param name="obj">The window to be updated.</param>
''' <returns>True if success, false if failure.</returns>
Public Shared Function InvalidateWindow(ByVal obj As Windows.ISalWindow) As Boolean
    ' True only means the window existed. No result from Invalidate is inspected.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "InvalidateWindow", "Object is null", TraceLevel.Warning)
        Return False
    End If

    obj.Invalidate()

    Return True
End Function
#End Region
'End Method: Public Function InvalidateWindow(ByVal obj As Windows.ISalWindow) As Boolean

'IsButtonChecked
#Region "Method: IsButtonChecked(ByVal obj As Windows.ISalWindow) As Boolean"
''' <summary>
''' Determines whether a check box or push button is in the checked state.
''' </summary>
''' <param name="obj">The Window to be checked.</param>
''' <returns>True if checked, false if not checked.</returns>
Public Shared Function IsButtonChecked(ByVal obj As Windows.ISalWindow) As Boolean
    ' Returns False for a null or non-checkable window, the same value an unchecked button gives.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "IsButtonChecked", "Object is null", TraceLevel.Warning)
        Return False
    End If

    If Not TypeOf obj Is Windows.ISalCheckable Then
        SalTrace.WriteLine("SalWin", "IsButtonChecked", "Object is not the correct type", TraceLevel.Warning)
        Return False
    End If

    Return DirectCast(obj, Windows.ISalCheckable).IsButtonChecked
End Function
#End Region
'End Method: Public Function IsButtonChecked(ByVal obj As Windows.ISalWindow) As Boolean

'IsNull
#Region "Method: IsNull(ByVal obj As Windows.ISalWindow) As Boolean"
''' <summary>
''' Determines whether a field contains no data.
''' </summary>
''' <param name="obj">The window to be checked.</param>
''' <returns>True if no data is present, False if data is present.</returns>
Public Shared Function IsNull(ByVal obj As Windows.ISalWindow) As Boolean
    ' A missing window returns False, the same answer a field holding data gives. False on its own
    ' therefore does not show that a field exists and has a value; the trace records which case
    ' occurred.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "IsNull", "Object is null", TraceLevel.Warning)
        Return False
    End If

    ' List boxes are checked ahead of the ISalField test because they answer IsNull themselves. If
    ' this test moved below the ISalField check, a list box that is not a field would be rejected
    ' with a type warning instead of reporting whether it is empty.
    If TypeOf obj Is Windows.SalListBox Then
        Return DirectCast(obj, Windows.SalListBox).IsNull
    End If

    If Not TypeOf obj Is Windows.ISalField Then
        SalTrace.WriteLine("SalWin", "IsNull", "Object is not the correct type", TraceLevel.Warning)
        Return False
    End If

    Return DirectCast(obj, Windows.ISalField).IsNull
End Function
#End Region
'End Method: Public Function IsNull(ByVal obj As Windows.ISalWindow) As Boolean

'IsValidDateTime
#Region "Method: IsValidDateTime(ByVal obj As Windows.ISalWindow) As Boolean"
''' <summary>
''' Determines whether an in-memory date value is a valid date.
''' </summary>
''' <param name="obj">The field to be checked.</param>
''' <returns>TRUE if the date is valid; FALSE if the date is not valid.</returns>
Public Shared Function IsValidDateTime(ByVal obj As Windows.ISalWindow) As Boolean
    ' Returns False for a null or non-field window, the same value an invalid date gives.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "IsValidDateTime", "Object is null", TraceLevel.Warning)
        Return False
    End If

    If Not TypeOf obj Is Windows.ISalField Then
        SalTrace.WriteLine("SalWin", "IsValidDateTime", "Object is not the correct type", TraceLevel.Warning)
        Return False
    End If

    Return DirectCast(obj, Windows.ISalField).IsValidDateTime
End Function
#End Region
'End Method: Public Function IsValidDateTime(ByVal obj as Windows.ISalWindow) As Boolean

'IsValidDecimal
#Region "Method: IsValidDecimal(ByVal obj As Windows.ISalWindow, ByVal arg1 As Long, ByVal arg2 As Long) As Boolean"
''' <summary>
''' Examines the window’s contents and determines whether the value is a valid decimal value in the format specified.
''' </summary>
''' <param name="obj">The field to be checked.</param>
''' <param name="arg1">The (one-based) number of digits preceedign the decimal position. The number cannot be 0, and if not specified as a argument 1 is the assumed default.</param>
''' <param name="arg2">The (zero-based) number of digits folloing the decimal position. A number of 0 indicates no digits after the decimal, and if not specified as an argument 0 is the assumed default.</param>
Public Shared Function IsValidDecimal(ByVal obj As Windows.ISalWindow, ByVal arg1 As Long, ByVal arg2 As Long) As Boolean
    ' Returns False for a null or non-field window, the same value an invalid decimal gives.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "IsValidDecimal", "Object is null", TraceLevel.Warning)
        Return False
    End If

    If Not TypeOf obj Is Windows.ISalField Then
        SalTrace.WriteLine("SalWin", "IsValidDecimal", "Object is not the correct type", TraceLevel.Warning)
        Return False
    End If

    ' arg1 and arg2 are passed on unchanged; no default digit counts are filled in at this level.
    Return DirectCast(obj, Windows.ISalField).IsValidDecimal(arg1, arg2)
End Function
#End Region
'End Method: Public Function IsValidDecimal(ByVal obj As Windows.ISalWindow, ByVal arg1 As Long, ByVal arg2 As Long) As Boolean

'IsValidInteger
#Region "Method: IsValidInteger(ByVal obj As Windows.ISalWindow) As Boolean"
''' <summary>
''' Verifies whether a field contains valid integer data.
''' </summary>
''' <param name="obj">The field to be checked.</param>
Public Shared Function IsValidInteger(ByVal obj As Windows.ISalWindow) As Boolean
    ' Returns False for a null or non-field window, the same value a non-integer gives.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "IsValidInteger", "Object is null", TraceLevel.Warning)
        Return False
    End If

    If Not TypeOf obj Is Windows.ISalField Then
        SalTrace.WriteLine("SalWin", "IsValidInteger", "Object is not the correct type", TraceLevel.Warning)
        Return False
    End If

    Return DirectCast(obj, Windows.ISalField).IsValidInteger
End Function
#End Region
'End Method: Public Function IsValidInteger(ByVal obj As Windows.ISalWindow) As Boolean

'IsValidNumber
#Region "Method: IsValidNumber(ByVal obj As Windows.ISalWindow) As Boolean"
''' <summary>
''' Verifies whether a field contains a valid number.
''' </summary>
''' <param name="obj">The field to be checked.</param>
Public Shared Function IsValidNumber(ByVal obj As Windows.ISalWindow) As Boolean
    ' Returns False for a null or non-field window, the same value a non-number gives.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "IsValidNumber", "Object is null", TraceLevel.Warning)
        Return False
    End If

    If Not TypeOf obj Is Windows.ISalField Then
        SalTrace.WriteLine("SalWin", "IsValidNumber", "Object is not the correct type", TraceLevel.Warning)
        Return False
    End If

    Return DirectCast(obj, Windows.ISalField).IsValidNumber
End Function
#End Region
'End Method: Public Function IsValidNumber(ByVal obj As Windows.ISalWindow) As Boolean

'IsWindowEnabled
#Region "Method: IsWindowEnabled(ByVal obj As Windows.ISalWindow) As Boolean"
''' <summary>
''' Determines whether a window or control is enabled.
''' </summary>
''' <param name="obj">The window to be checked.</param>
''' <returns>True if Enabled, False if Disabled.</returns>
Public Shared Function IsWindowEnabled(ByVal obj As Windows.ISalWindow) As Boolean
    ' Returns False for a null window, the same value a disabled window gives. No type check is
    ' made, since Enabled is defined on every ISalWindow.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "IsWindowEnabled", "Object is null", TraceLevel.Warning)
        Return False
    End If

    Return obj.Enabled
End Function
#End Region
'End Method: Public Function IsWindowEnabled(ByVal obj As Windows.ISalWindow) As Boolean

'IsWindowVisible
#Region "Method: IsWindowVisible(ByVal obj As Windows.ISalWindow) As Boolean"
''' <summary>
''' Determines the visibility state of a window.
''' </summary>
''' <param name="obj">The window to be checked.</param>
''' <returns>The visibility state of the window:  TRUE for visible, FALSE for not visible.</returns>
Public Shared Function IsWindowVisible(ByVal obj As Windows.ISalWindow) As Boolean
    ' Returns False for a null window, the same value a hidden window gives. No type check is
    ' made, since Visible is defined on every ISalWindow.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "IsWindowVisible", "Object is null", TraceLevel.Warning)
        Return False
    End If

    Return obj.Visible
End Function
#End Region
'End Method: Public Function IsWindowVisible(ByVal obj As Windows.ISalWindow) As Boolean

'ListAdd
#Region "Method: ListAdd(ByVal obj As Windows.ISalWindow, ByVal arg1 As String) As Long"
''' <summary>
''' Adds an entry to the end of a text box, list box, or combo box item list.
''' </summary>
''' <param name="obj">The list where the item should be added.</param>
''' <param name="arg1">The string value to be added to the item list.</param>
''' <returns>The zero-based index of the place in the list where the string was added.</returns>
Public Shared Function ListAdd(ByVal obj As Windows.ISalWindow, ByVal arg1 As String) As Long
    ' Both guards return 0, because Nothing converts to 0 for a Long return type. No entry is
    ' added in that case, so the trace is the only record that the call was refused.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "ListAdd", "Object is null", TraceLevel.Warning)
        Return Nothing
    End If

    If Not TypeOf obj Is Windows.ISalList Then
        SalTrace.WriteLine("SalWin", "ListAdd", "Object is not the correct type", TraceLevel.Warning)
        Return Nothing
    End If

    Return DirectCast(obj, Windows.ISalList).Add(arg1)
End Function
#End Region
'End Method: Public Function ListAdd(ByVal obj As Windows.ISalWindow, ByVal arg1 As String) As Long

'ListClear
#Region "Method: ListClear(ByVal obj As Windows.ISalWindow) As Boolean"
''' <summary>
''' Clears all items in a window’s item list.
''' </summary>
''' <param name="obj">The window of the list to be cleared.</param>
Public Shared Function ListClear(ByVal obj As Windows.ISalWindow) As Boolean
    ' Only ISalList windows can be cleared. Both guards return False and leave any existing items
    ' in place.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "ListClear", "Object is null", TraceLevel.Warning)
        Return False
    End If

    If Not TypeOf obj Is Windows.ISalList Then
        SalTrace.WriteLine("SalWin", "ListClear", "Object is not the correct type", TraceLevel.Warning)
        Return False
    End If

    Return DirectCast(obj, Windows.ISalList).Clear
End Function
#End Region
'End Method: Public Function ListClear(ByVal obj As Windows.ISalWindow) As Boolean

'ListDelete
#Region "Method: ListDelete(ByVal obj As Windows.ISalWindow, ByVal arg1 As Long) As Long"
''' <summary>
''' Deletes a list box or combo box item from the text box, list box, or combo box item list.
''' </summary>
''' <param name="obj">The window of the item to be deleted.</param>
''' <param name="arg1">The (zero-based) index of the item to be deleted.</param>
''' <returns>[0] ——»If there were no errors (the item was successfully deleted or the requested index is out of range)
''' <p/>[Non Zero] ——»An error code.</returns>
Public Shared Function ListDelete(ByVal obj As Windows.ISalWindow, ByVal arg1 As Long) As Long
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "ListDelete", "Object is null", TraceLevel.Warning)
        Return Nothing
    End If

    If Not TypeOf obj Is Windows.ISalList Then
        SalTrace.WriteLine("SalWin", "ListDelete", "Object is not the correct type", TraceLevel.Warning)
        Return Nothing
    End If

    ' Return Nothing in a Long function yields 0, which the return values above describe as no
    ' error. Both guards therefore report 0 while deleting nothing. Only the trace distinguishes
    ' this from a real deletion or an out-of-range index.
    Return DirectCast(obj, Windows.ISalList).Delete(arg1)
End Function
#End Region
'End Method: Public Function ListDelete(ByVal obj As Windows.ISalWindow, ByVal arg1 As Long) As Long

'ListFiles
#Region "Method: ListFiles(ByVal obj As Windows.ISalWindow, ByVal arg1 As Windows.ISalWindow, ByRef arg2 As String, ByVal arg3 As Long) As Boolean"
''' <summary>
''' Designates a text box list as a file list.
''' </summary>
''' <param name="obj">The metadata of the list to designate.</param>
''' <param name="arg1">The String this is bound to the Filemask field.</param>
''' <param name="arg2">A string containing the file mask that defines the type of files that should be included in the list. Wildcard characters are accepted.</param>
''' <param name="arg3">Any of the following file attributes, specified by an integer at runtime or by predefined constant in the 4GL, specifies the type of files to include in the list.</param>
Public Shared Function ListFiles(ByVal obj As Windows.ISalWindow, ByVal arg1 As Windows.ISalWindow, ByRef arg2 As String, ByVal arg3 As Long) As Boolean
    ' Only obj is guarded. arg1 has no null or type test of its own before the cast below.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "ListFiles", "Object is null", TraceLevel.Warning)
        Return False
    End If

    If Not TypeOf obj Is Windows.ISalList Then
        SalTrace.WriteLine("SalWin", "ListFiles", "Object is not the correct type", TraceLevel.Warning)
        Return False
    End If

    ' arg1 goes through DirectCast, so it must be a Windows.SalTextBoxString or Nothing. Any other
    ' window type throws InvalidCastException here instead of being logged and answered with
    ' False, as the obj checks are. arg2 is passed ByRef, so Files may replace the caller's mask
    ' string.
    Return DirectCast(obj, Windows.ISalList).Files(DirectCast(arg1, Windows.SalTextBoxString), arg2, arg3)
End Function
#End Region
'End Method: Public Function ListFiles(ByVal obj As Windows.ISalWindow, ByVal arg1 As Windows.ISalWindow, ByRef arg2 As String, ByVal arg3 As Long) As Boolean

''' <summary>
''' Returns information about the current selections in a multi-select list box.
''' </summary>
''' <param name="obj">The identity of the multi-select list box whose selections are being inquired about.</param>
''' <param name="arg1">An array of integers listing the logical positions (indexes) of all selected entries in the list box.
''' The first entry in the list is index 0 (zero).
''' </param>
Public Shared Function ListGetMultiSelect(ByVal obj As Windows.ISalWindow, ByVal arg1 As SalLongArray) As Boolean
    ' This is one of three overloads with identical guards, one for each array type. The
    ' compile-time type of the caller's array picks the overload, so any change to these checks
    ' must be repeated in all three.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "ListGetMultiSelect", "Object is null", TraceLevel.Warning)
        Return False
    End If

    If Not TypeOf obj Is Windows.ISalList Then
        SalTrace.WriteLine("SalWin", "ListGetMultiSelect", "Object is not the correct type", TraceLevel.Warning)
        Return False
    End If

    Return DirectCast(obj, Windows.ISalList).GetMultiSelect(arg1)
End Function
#Region "Method: ListGetMultiSelect(ByVal obj As Windows.ISalWindow, ByVal arg1 As SalNumericArray(Of SalLong)) As Boolean"
''' <summary>
''' Returns information about the current selections in a multi-select list box.
''' </summary>
''' <param name="obj">The identity of the multi-select list box whose selections are being inquired about.</param>
''' <param name="arg1">An array of integers listing the logical positions (indexes) of all selected entries in the list box.
''' The first entry in the list is index 0 (zero).
''' </param>
Public Shared Function ListGetMultiSelect(ByVal obj As Windows.ISalWindow, ByVal arg1 As SalNumericArray(Of SalLong)) As Boolean
    ' Overload for SalNumericArray(Of SalLong). Its guards match the other two ListGetMultiSelect
    ' overloads.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "ListGetMultiSelect", "Object is null", TraceLevel.Warning)
        Return False
    End If

    If Not TypeOf obj Is Windows.ISalList Then
        SalTrace.WriteLine("SalWin", "ListGetMultiSelect", "Object is not the correct type", TraceLevel.Warning)
        Return False
    End If

    Return DirectCast(obj, Windows.ISalList).GetMultiSelect(arg1)
End Function
#End Region
'End Method: Public Function ListGetMultiSelect(ByVal obj As Windows.ISalWindow, ByVal arg1 As SalNumericArray(Of SalLong)) As Boolean
#Region "Method: ListGetMultiSelect(ByVal obj As Windows.ISalWindow, ByVal arg1 As SalNumericArray(Of SalDecimal)) As Boolean"
''' <summary>
''' Returns information about the current selections in a multi-select list box.
''' </summary>
''' <param name="obj">The identity of the multi-select list box whose selections are being inquired about.</param>
''' <param name="arg1">An array of integers listing the logical positions (indexes) of all selected entries in the list box.
''' The first entry in the list is index 0 (zero).
''' </param>
Public Shared Function ListGetMultiSelect(ByVal obj As Windows.ISalWindow, ByVal arg1 As SalNumericArray(Of SalDecimal)) As Boolean
    ' Overload for SalNumericArray(Of SalDecimal). Its guards match the other two
    ' ListGetMultiSelect overloads.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "ListGetMultiSelect", "Object is null", TraceLevel.Warning)
        Return False
    End If

    If Not TypeOf obj Is Windows.ISalList Then
        SalTrace.WriteLine("SalWin", "ListGetMultiSelect", "Object is not the correct type", TraceLevel.Warning)
        Return False
    End If

    Return DirectCast(obj, Windows.ISalList).GetMultiSelect(arg1)
End Function
#End Region
'End Method: Public Function ListGetMultiSelect(ByVal obj As Windows.ISalWindow, ByVal arg1 As SalNumericArray(Of SalDecimal)) As Boolean

'ListInsert
#Region "Method: ListInsert(ByVal obj As Windows.ISalWindow, ByVal arg1 As Long, ByVal arg2 As String) As Long"
''' <summary>
''' Inserts a new entry into a text box list.
''' </summary>
''' <param name="obj">The item that will receive the new entry.</param>
''' <param name="arg1">The (zero-based) index of the item's list where the new entry will be inserted.</param>
''' <param name="arg2">The new entry.</param>
''' <returns>[Non Zero] ——»The (zero-based) index of the inserted item.
''' <p/>[LB_ERR] ——»An error occurred</returns>
Public Shared Function ListInsert(ByVal obj As Windows.ISalWindow, ByVal arg1 As Long, ByVal arg2 As String) As Long
    ' Both guards return 0 (Nothing as Long) and insert nothing. arg1 is passed on unchanged as
    ' the zero-based position.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "ListInsert", "Object is null", TraceLevel.Warning)
        Return Nothing
    End If

    If Not TypeOf obj Is Windows.ISalList Then
        SalTrace.WriteLine("SalWin", "ListInsert", "Object is not the correct type", TraceLevel.Warning)
        Return Nothing
    End If

    Return DirectCast(obj, Windows.ISalList).Insert(arg1, arg2)
End Function
#End Region
'End Method: Public Function ListInsert(ByVal obj As Windows.ISalWindow, ByVal arg1 As Long, ByVal arg2 As String) As Long

'ListPopulate
#Region "Method: ListPopulate(ByVal obj As Windows.ISalWindow, ByVal arg1 As Database.SqlHandle, ByVal arg2 As Database.SqlStatement) As Boolean"
Public Shared Function ListPopulate(ByVal obj As Windows.ISalWindow, ByVal arg1 As Database.SqlHandle, _
                                    ByVal arg2 As Database.SqlStatement) As Boolean
    ' This is the shortest overload. It passes Nothing for hContext and False for useErrException
    ' to the five-argument version, which holds all checks.
    Return ListPopulate(obj, arg1, arg2, Nothing, False)
End Function

''' <summary>
''' Populates the given List with values from the database. For combo and list boxes, whatever data values are in the column meta-data will be available for selecting back to SAL or application will be loaded into the list.
''' </summary>
''' <param name="obj">The window instance.</param>
''' <param name="arg1">Database handle obtained from the SqlConnect() Or SqlCursor() function.</param>
''' <param name="arg2">String returned from SqlSelect() or SqlPrepare() containing column names separated by commas. Form is "select column1, column2,..., from table
'''   where tablename = condition".</param>
''' <returns>
'''   <para>True - Success.</para>
'''   <para>False - Error occured or the list returned did not have any rows.</para>
''' </returns>
Public Shared Function ListPopulate(ByVal obj As Windows.ISalWindow, ByVal arg1 As Database.SqlHandle, _
                                    ByVal arg2 As Database.SqlStatement, ByVal useErrException As Boolean) As Boolean
    ' Passes Nothing for hContext while keeping the caller's useErrException.
    Return ListPopulate(obj, arg1, arg2, Nothing, useErrException)
End Function

''' <summary>
''' Populates the given List with values from the database. For combo and list boxes, whatever data values are in the column meta-data will be available for selecting back to SAL or application will be loaded into the list.
''' </summary>
''' <param name="obj">The window instance.</param>
''' <param name="arg1">Database handle obtained from the SqlConnect() Or SqlCursor() function.</param>
''' <param name="arg2">String returned from SqlSelect() or SqlPrepare() containing column names separated by commas. Form is "select column1, column2,..., from table
'''   where tablename = condition".</param>
''' <param name="hContext">The context instance.</param>
''' <returns>
'''   <para>True - Success.</para>
'''   <para>False - Error occured or the list returned did not have any rows.</para>
''' </returns>
Public Shared Function ListPopulate(ByVal obj As Windows.ISalWindow, _
                                    ByVal arg1 As Database.SqlHandle, _
                                    ByVal arg2 As Database.SqlStatement, _
                                    ByVal hContext As SalContext) As Boolean
    ' Passes False for useErrException while keeping the caller's hContext.
    Return ListPopulate(obj, arg1, arg2, hContext, False)
End Function

''' <summary>
''' Populates the given List with values from the database. For combo and list boxes, whatever data values are in the column meta-data will be available for selecting back to SAL or application will be loaded into the list.
''' </summary>
''' <param name="obj">The window instance.</param>
''' <param name="arg1">Database handle obtained from the SqlConnect() Or SqlCursor() function.</param>
''' <param name="arg2">String returned from SqlSelect() or SqlPrepare() containing column names separated by commas. Form is "select column1, column2,..., from table
'''   where tablename = condition".</param>
''' <param name="hContext">The context instance.</param>
''' <returns>
'''   <para>True - Success.</para>
'''   <para>False - Error occured or the list returned did not have any rows.</para>
''' </returns>
Public Shared Function ListPopulate(ByVal obj As Windows.ISalWindow, _
                                    ByVal arg1 As Database.SqlHandle, _
                                    ByVal arg2 As Database.SqlStatement, _
                                    ByVal hContext As SalContext, _
                                    ByVal useErrException As Boolean) As Boolean
    ' All four ListPopulate overloads end here. The null and type guards therefore exist only in
    ' this version and cover every entry point.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "ListPopulate", "Object is null", TraceLevel.Warning)
        Return False
    End If

    If Not TypeOf obj Is Windows.ISalList Then
        SalTrace.WriteLine("SalWin", "ListPopulate", "Object is not the correct type", TraceLevel.Warning)
        Return False
    End If

    ' hContext is Nothing whenever the call came through an overload without a context.
    ' useErrException is False unless the caller set it.
    Return DirectCast(obj, Windows.ISalList).Populate(arg1, arg2, hContext, useErrException)
End Function
#End Region
'End Method: Public Function ListPopulate(ByVal obj As Windows.ISalWindow, ByVal arg1 As Database.SqlHandle, ByVal arg2 As Database.SqlStatement) As Boolean

'ListQueryCount
#Region "Method: ListQueryCount(ByVal obj As Windows.ISalWindow) As Long"
''' <summary>
''' Returns the number of strings in a text box or combo box item list.
''' </summary>
''' <param name="obj">The list for which to find the number of entries.</param>
''' <returns>The number of items in the list box.</returns>
Public Shared Function ListQueryCount(ByVal obj As Windows.ISalWindow) As Long
    ' Null or non-list windows return 0 (Nothing as Long), the same count an empty list returns.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "ListQueryCount", "Object is null", TraceLevel.Warning)
        Return Nothing
    End If

    If Not TypeOf obj Is Windows.ISalList Then
        SalTrace.WriteLine("SalWin", "ListQueryCount", "Object is not the correct type", TraceLevel.Warning)
        Return Nothing
    End If

    Return DirectCast(obj, Windows.ISalList).QueryCount
End Function
#End Region
'End Method: Public Function ListQueryCount(ByVal obj As Windows.ISalWindow) As Long

'ListQueryFile
#Region "Method: ListQueryFile(ByVal obj As Windows.ISalWindow, ByRef arg1 As String) As Boolean"
''' <summary>
''' Queries the full path of the selected file in a file list box.
''' </summary>
''' <param name="obj">The file list box that contains the selected file.</param>
''' <param name="arg1">The variable to receive the pathname of the selected file in the file list box.</param>
Public Shared Function ListQueryFile(ByVal obj As Windows.ISalWindow, ByRef arg1 As String) As Boolean
    ' Only ISalList windows can report a selected file. On either guard arg1 keeps the caller's
    ' value and False is returned.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "ListQueryFile", "Object is null", TraceLevel.Warning)
        Return False
    End If

    If Not TypeOf obj Is Windows.ISalList Then
        SalTrace.WriteLine("SalWin", "ListQueryFile", "Object is not the correct type", TraceLevel.Warning)
        Return False
    End If

    Return DirectCast(obj, Windows.ISalList).QueryFile(arg1)
End Function
#End Region
'End Method: Public Function ListQueryFile(ByVal obj As Windows.ISalWindow, ByRef arg1 As String) As Boolean

'ListQueryMultiCount
#Region "Method: ListQueryMultiCount(ByVal obj As Windows.ISalWindow) As Long"
''' <summary>
''' Returns the number of selected items from a multi-select list box or file list box.
''' </summary>
''' <param name="obj">The list box.</param>
''' <returns>The number of selected items.</returns>
Public Shared Function ListQueryMultiCount(ByVal obj As Windows.ISalWindow) As Long
    ' Null or non-list windows return 0 (Nothing as Long), the same count a list with no selection
    ' returns.
    If obj Is Nothing Then
        SalTrace.WriteLine("SalWin", "ListQueryMultiCount", "Object is null", TraceLevel.Warning)
        Return Nothing
    End If

    If Not TypeOf obj Is Windows.ISalList Then
        SalTrace.WriteLine("SalWin", "ListQueryMultiCount", "Object is not the correct type", TraceLevel.Warning)
        Return Nothing
    End If

    Return DirectCast(obj, Windows.ISalList).QueryMultiCount
End Function
#End Region
'End Method: Public Function ListQueryMultiCount(ByVal obj As Windows.ISalWindow) As Long

End Class
End Namespace
