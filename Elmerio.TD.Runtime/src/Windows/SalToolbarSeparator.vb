' Exposes the emulated toolbar separator under this namespace, adding no members of its own.
Imports Elmerio.TD.Runtime.Wpf.Emulation

Namespace Windows
	Public Class SalToolBarSeparator
		Inherits Elmerio.TD.Runtime.Wpf.Emulation.ToolBarSeparator
	End Class
End Namespace
