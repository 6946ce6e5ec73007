' Declares user32 and kernel32 entry points for sending window messages, reading key state and
' system metrics, and loading icons. A handle returned by LoadLibraryEx can be passed to LoadIcon
' as hInstance, and must later be released with FreeLibrary.
Option Strict Off
Option Explicit On

Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports System.Runtime.InteropServices
Namespace Windows
Module DLLPrep
    ''' <summary>
    ''' The value is held as UInt64. Under Option Strict Off it narrows implicitly when passed as
    ''' LoadLibraryEx's UInt32 dwFlags.
    ''' </summary>
    Friend ReadOnly LOAD_LIBRARY_AS_DATAFILE As UInt64 = Convert.ToUInt64(2)


    Declare Auto Function SendMessage Lib "user32" Alias "SendMessageA" _
    (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Declare Auto Function GetKeyState Lib "user32" (ByVal nVirtKey As Integer) As Integer

    Declare Auto Function LoadLibraryEx Lib "kernel32" _
    (ByVal lpFileName As String, ByVal hFile As IntPtr, ByVal dwFlags As UInt32) As IntPtr

    ''' <summary>
    ''' With SetLastError set, callers can read the Win32 error through Marshal.GetLastWin32Error
    ''' when this returns False.
    ''' </summary>
    <DllImport("kernel32", SetLastError:=True, CharSet:=CharSet.Auto)> _
    Public Function FreeLibrary(ByVal hModule As IntPtr) As Boolean
    End Function


    Declare Auto Function LoadIcon Lib "user32" Alias "LoadIcon" ( _
        ByVal hInstance As System.IntPtr, _
        ByVal pName As System.IntPtr) As System.IntPtr

    Friend Declare Function GetSystemMetrics Lib "user32.dll" ( _
            ByVal nIndex As Int32) As Int32

End Module
End Namespace
