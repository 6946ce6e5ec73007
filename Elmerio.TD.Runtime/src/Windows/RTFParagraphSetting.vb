Namespace Windows

''' <summary>
''' The paragraph settings of SalRTFParagraphGetSetting and SalRTFParagraphSetSetting.
''' </summary>
Public Enum RTFParagraphSetting As Long
    Indent = 1
    LeftMargin = 2
    RightMargin = 3
End Enum

End Namespace
