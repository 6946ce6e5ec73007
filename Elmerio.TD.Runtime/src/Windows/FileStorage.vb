' Declares a two-member enum that tells external storage apart from internal storage.
Namespace Windows

#Region "Enums"
Public Enum FileStorage
    [External]
    [Internal]
End Enum
#End Region
End Namespace
