''' <summary>
''' Output formats for printing a report: plain text, RTF or PDF.
''' </summary>
Public Enum RBPrintFormat
    useTEXT = 0
    useRTF = 1
    usePDF = 2
End Enum
