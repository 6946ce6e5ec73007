''' <summary>
''' Hosts a report preview as a native child window inside a host control. BuildWindowCore has the
''' wrapped report window create its preview under the given parent handle and returns that handle.
''' DestroyWindowCore tells the report window to destroy itself, then drops the reference.
''' </summary>
Public Class ReportHost
    Inherits Wpf.Emulation.ReportHostControl

    Private m_RepWin As SalReportWindow
    Private m_handle As IntPtr

    Public Sub New(ByVal repWin As SalReportWindow)
        m_RepWin = repWin
    End Sub

    Protected Overrides Function BuildWindowCore(ByVal hwndParent As System.Runtime.InteropServices.HandleRef) As System.Runtime.InteropServices.HandleRef
        Me.m_handle = m_RepWin.PreviewWindow(hwndParent.Handle)
        Return New System.Runtime.InteropServices.HandleRef(Me, Me.m_handle)
    End Function

    Protected Overrides Sub DestroyWindowCore(ByVal hwnd As System.Runtime.InteropServices.HandleRef)
        Me.m_RepWin.DestroyMe()
        Me.m_RepWin = Nothing
    End Sub
End Class
