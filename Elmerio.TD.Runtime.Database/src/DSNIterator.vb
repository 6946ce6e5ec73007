' Lists ODBC data source names by reading the value names under the ODBC Data Sources registry key
' through direct advapi32 calls. GetAllDSNs runs GetDSNs four times, once for each of the 32-bit
' and 64-bit registry views of the local machine and current user hives. Every call adds the names
' it finds to one shared list. RegistryWrapper holds the hive handles, access flags and P/Invoke
' declarations that both methods use.
Imports System.Text

Public NotInheritable Class RegistryWrapper
    Public Shared HKEY_CURRENT_USER As UIntPtr
    Public Shared HKEY_LOCAL_MACHINE As UIntPtr
    Public Shared KEY_QUERY_VALUE As Integer
    Public Shared KEY_READ As Integer
    Public Shared KEY_SET_VALUE As Integer
    Public Shared KEY_CREATE_SUB_KEY As Integer
    Public Shared KEY_ENUMERATE_SUB_KEYS As Integer
    Public Shared KEY_WOW64_64KEY As Integer
    Public Shared KEY_WOW64_32KEY As Integer

    ''' <summary>
    ''' Only the value name is requested, because the type and data pointers are passed as
    ''' IntPtr.Zero. lpcValueName is counted in characters and is overwritten on return with the
    ''' length of the name returned.
    ''' </summary>
    Public Declare Auto Function RegEnumValue Lib "advapi32.dll" (
hKey As UIntPtr,
dwIndex As UInteger,
lpValueName As StringBuilder,
ByRef lpcValueName As UInteger,
lpReserved As IntPtr,
lpType As IntPtr,
lpData As IntPtr,
lpcbData As IntPtr) As UInteger

    Public Declare Auto Function RegOpenKeyExW Lib "advapi32.dll" (hKey As UIntPtr, subKey As String, options As UInteger, sam As Integer, ByRef phkResult As UIntPtr) As Integer

    ''' <summary>
    ''' The private constructor means the class is used only through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub
End Class


Friend Class DSNIterator
    Private Const ERROR_SUCCESS As Long = 0

    Private Declare Function RegCloseKey Lib "advapi32.dll" (hKey As UIntPtr) As Integer

    ''' <summary>
    ''' Opens the ODBC Data Sources key under hKey, asking for KEY_READ combined with the view flag.
    ''' It then reads values by index from 0 and adds each non-empty name to theList. If the open
    ''' fails, nothing is added and no key is closed.
    ''' </summary>
    Private Shared Sub GetDSNs(hKey As UIntPtr, flag64or32 As Integer, theList As List(Of String))
        Const ERROR_MORE_DATA As Long = 234
        Dim retVal As Long = 0
        Dim subKeyName As String = "SOFTWARE\ODBC\ODBC.INI\ODBC Data Sources"
        Dim openedKey As UIntPtr = UIntPtr.Zero
        Dim valueName As New StringBuilder(1024)

        Try
            retVal = RegistryWrapper.RegOpenKeyExW(hKey, subKeyName, 0, RegistryWrapper.KEY_READ Or flag64or32, openedKey)
        Catch ex As DllNotFoundException
            ' No registry on this system: the key cannot be opened.
            Return
        End Try

        If (retVal = ERROR_SUCCESS) Then
            Dim index As UInteger = 0
            Dim lengthValueName As UInteger = 1024


            retVal = RegistryWrapper.RegEnumValue(
                    openedKey,
                    index,
                    valueName,
                    lengthValueName,
                    IntPtr.Zero,
                    IntPtr.Zero,
                    IntPtr.Zero,
                    IntPtr.Zero)

            ' Any other return code, such as the no-more-items result, ends the loop.
            ' ERROR_MORE_DATA does not end it, so a name that did not fit still lets later indexes
            ' be read.
            While (retVal = ERROR_MORE_DATA OrElse retVal = ERROR_SUCCESS)
                ' RegEnumValue replaces the length with the size of the name it just returned, so
                ' it is reset to the 1024-character buffer size here. Without the reset, a
                ' 9-character name would cap the next call at 9 characters and return
                ' ERROR_MORE_DATA.
                lengthValueName = &H400I
                index += 1
                If (Not String.IsNullOrEmpty(valueName.ToString())) Then
                    theList.Add(valueName.ToString())
                End If
                valueName = New StringBuilder(1024)

                retVal = RegistryWrapper.RegEnumValue(
                  openedKey,
                  index,
                  valueName,
                  lengthValueName,
                  IntPtr.Zero,
                  IntPtr.Zero,
                  IntPtr.Zero,
                  IntPtr.Zero)
            End While
            ' The key is closed only on this path, because openedKey holds a handle only after
            ' RegOpenKeyExW succeeded.
            RegCloseKey(openedKey)
        End If
    End Sub

    ''' <summary>
    ''' Results come in this order: local machine 32-bit, local machine 64-bit, current user 32-bit,
    ''' current user 64-bit. Nothing is de-duplicated, so a name found by more than one of these
    ''' lookups appears once for each lookup.
    ''' </summary>
    Public Shared Function GetAllDSNs() As List(Of String)
        Dim openedKey As UIntPtr = UIntPtr.Zero
        Dim resultList As New List(Of String)

        Dim hk32 As Integer = RegistryWrapper.KEY_WOW64_32KEY
        Dim hk64 As Integer = RegistryWrapper.KEY_WOW64_64KEY

        GetDSNs(RegistryWrapper.HKEY_LOCAL_MACHINE, hk32, resultList)

        GetDSNs(RegistryWrapper.HKEY_LOCAL_MACHINE, hk64, resultList)

        GetDSNs(RegistryWrapper.HKEY_CURRENT_USER, hk32, resultList)

        GetDSNs(RegistryWrapper.HKEY_CURRENT_USER, hk64, resultList)

        Return resultList
    End Function

End Class
