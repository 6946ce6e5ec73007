''' <summary>
''' SalMessageBox for compiled programs. The SAL style flags, MB_* buttons and icons, and the ID*
''' results have the same numbers as the WPF message box enumerations.
''' </summary>
Public Class SalMessageBox
    Private Sub New()
    End Sub

    Public Shared Function Show(ByVal text As String, ByVal caption As String, ByVal style As Long) As Long
        Return System.Windows.MessageBox.Show(text, caption, CType(style And &HF, System.Windows.MessageBoxButton), CType(style And &HF0, System.Windows.MessageBoxImage))
    End Function
End Class
