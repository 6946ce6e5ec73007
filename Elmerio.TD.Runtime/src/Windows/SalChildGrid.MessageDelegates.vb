' Declares delegate types for handlers of the partial SalChildGrid class that each take a single
' WindowsMsgEventArgs and return nothing. The whole file is compiled only when TARGET_DB is
' neither INFORMIX nor GENERO, and each inner conditional repeats that same test, so every
' delegate exists exactly when the class part does.
#If TARGET_DB <> "INFORMIX" And TARGET_DB <> "GENERO" Then

Namespace Windows
    Partial Public Class SalChildGrid
        Inherits Wpf.Emulation.DataGrid.ExtendedDataGrid
        Implements IMessageable, ISalParentWindow, ISalGrid, Elmerio.TD.Runtime.SalSystem.IVarLookupTopLevel, ISalDragDrop

#Region "Public Event Delegates"
#If TARGET_DB <> "INFORMIX" And TARGET_DB <> "GENERO" Then
        ''' <summary>
        ''' All six delegates share this one signature, so a single method can be bound to any of
        ''' them.
        ''' </summary>
        Public Delegate Sub XMLRowDoneEventHandler(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
#End If

#If TARGET_DB <> "INFORMIX" And TARGET_DB <> "GENERO" Then
        Public Delegate Sub WMSizeEventHandler(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
#End If

#If TARGET_DB <> "INFORMIX" And TARGET_DB <> "GENERO" Then
        Public Delegate Sub WMMouseMoveEventHandler(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
#End If

#If TARGET_DB <> "INFORMIX" And TARGET_DB <> "GENERO" Then
        Public Delegate Sub WMRButtonDblClkEventHandler(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
#End If

#If TARGET_DB <> "INFORMIX" And TARGET_DB <> "GENERO" Then
        Public Delegate Sub WMRButtonDownEventHandler(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
#End If

#If TARGET_DB <> "INFORMIX" And TARGET_DB <> "GENERO" Then
        Public Delegate Sub WMRButtonUpEventHandler(ByVal WindowsMsgArgs As Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)
#End If

#End Region

    End Class
End Namespace

#End If
