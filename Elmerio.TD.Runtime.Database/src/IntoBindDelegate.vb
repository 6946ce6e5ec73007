''' <summary>
''' This delegate is used to create a reporting function
''' </summary>
Public Delegate Sub IntoBindDelegate(ByVal hWndContext As Elmerio.TD.Runtime.SalSystem.IVariableLookup, ByVal hWndItem As Elmerio.TD.Runtime.SalSystem.IVarLookupWindow, ByVal sqlState As SqlStatement)
