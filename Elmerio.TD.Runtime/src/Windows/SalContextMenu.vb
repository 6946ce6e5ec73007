Option Explicit On
Option Strict On

Imports System
Imports System.Windows
Imports System.Windows.Automation
Imports System.Windows.Controls
Imports Elmerio.TD.Wpf.Utils
Imports Elmerio.TD.Runtime.Wpf.Emulation

Namespace Windows

    ''' <summary>
    ''' Context menu replacement
    ''' </summary>
    ''' <remarks>
    ''' Must be used instead of the standard WPF Control. If not menus will not function properly.
    ''' </remarks>
    Public Class SalContextMenu
        Inherits System.Windows.Controls.ContextMenu

        ''' <summary>
        ''' Plain stored reference; it stays Nothing until a caller assigns it, and this class never
        ''' reads it itself.
        ''' </summary>
        Public Property ParentForm() As ISalParentWindow
            Get
                Return myParentForm
            End Get
            Set(ByVal value As ISalParentWindow)
                myParentForm = value
            End Set
        End Property
        Private myParentForm As ISalParentWindow

        Public Sub New()
            ' Styling is applied in the constructor, so every instance carries the runtime's look
            ' before it is first shown.
            Elmerio.TD.Runtime.Wpf.Emulation.Application.InitializeStyle(Me)
        End Sub

    End Class

End Namespace
