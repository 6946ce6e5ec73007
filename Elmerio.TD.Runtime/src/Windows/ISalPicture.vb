' Declares what a picture control must provide: clearing, loading from a file, a resource object,
' or binary or string data in a given format, reading that data back, and setting fit and scaling.
Imports Elmerio.TD.Runtime.Windows

Namespace Windows
Public Interface ISalPicture
    Inherits ISalControl

    Function PicClear() As Boolean
    Function PicSetBinary(ByVal nFormat As Long, ByVal bin1() As Byte) As Boolean
    Function PicGetBinary(ByVal nFormat As Long, ByRef bin1() As Byte) As Boolean
    Function PicSetFile(ByVal strFileName As String) As Boolean
    Function PicGetDescription(ByRef strDesc As String, ByVal intMaxLen As Long) As Long
    ''' <summary>
    ''' PicGetString and PicSetString each have a String and a Byte() overload, so picture data can
    ''' move either as text or as raw bytes.
    ''' </summary>
    Overloads Function PicGetString(ByVal intFormat As Long, ByRef strPict As Byte()) As Long
    Overloads Function PicGetString(ByVal intFormat As Long, ByRef strPict As String) As Long
    Overloads Function PicSetString(ByVal intFormat As Long, ByVal strPicture As String) As Boolean
    Overloads Function PicSetString(ByVal intFormat As Long, ByVal strPicture As Byte()) As Boolean
    Function PicSet(ByVal picResource As Object, ByVal intFormat As Long) As Boolean
    Function PicSetFit(ByVal intFit As Long, ByVal intScaleWidth As Long, ByVal intScaleHeight As Long) As Boolean
    Overloads Function PicGetImage(ByRef strImageBytes As String, ByRef intType As Long) As Long
    Overloads Function PicGetImage(ByRef strImageBytes As Byte(), ByRef intType As Long) As Long
    ''' <summary>
    ''' Though a setter, PicSetImage takes its byte array ByRef, so an implementation may replace
    ''' the array the caller's variable refers to.
    ''' </summary>
    Function PicSetImage(ByRef strImageBytes As Byte(), ByVal intType As Long) As Boolean
End Interface 'ISalPicture
End Namespace 'Elmerio.TD.Runtime.Windows
