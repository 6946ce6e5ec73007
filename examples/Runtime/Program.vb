''' <summary>
''' A functional class of the program, created by name the way SalObjCreateFromString does.
''' </summary>
Public Class Order
    Inherits SalFunctionalClass
    ''' <summary>
    ''' Each Order starts with these values, so the evaluations below read nQuantity as 3 and nPrice
    ''' as 12.5.
    ''' </summary>
    Public nQuantity As SalDecimal = New SalDecimal(3D)
    Public nPrice As SalDecimal = New SalDecimal(12.5D)
    Public sCustomer As String = "Smith"
End Class

Module Program
    Sub Main()
        ' Numbers and dates
        Dim nTotal As SalDecimal = New SalDecimal(12.5D) * 4
        ' nCount / 2 uses SalLong's Decimal division, so it prints 3.5.
        Dim nCount As SalLong = New SalLong(7L)
        Dim dtStart As SalDate = New SalDate(New DateTime(2024, 1, 31))
        ' 2024 is a leap year, so 30 days after January 31 is March 1. That quarter begins on
        ' January 1, and the days between print as 30.
        Dim dtDue As SalDate = dtStart + 30
        ' NULL counts as zero, so NULL + 1 prints as 1.
        Console.WriteLine("Numbers: 12.5 * 4 = " & nTotal.ToString() & ", 7 / 2 = " & (nCount / 2).ToString() & ", NULL + 1 = " & SalNumber.ToSalDecimal(SalDecimal.Null + 1).ToString())
        Console.WriteLine("Dates: " & dtStart.Value.ToString("yyyy-MM-dd") & " + 30 = " & dtDue.Value.ToString("yyyy-MM-dd") & ", quarter begins " & dtDue.QuarterBegin().Value.ToString("yyyy-MM-dd") & ", days between = " & (dtDue - dtStart).ToString())

        ' String functions
        Dim sUpper As String = Nothing, sRight As String = Nothing
        Sal.StrUpper("runtime", sUpper)
        Sal.StrRight("expression", 4, sRight)
        Dim sPacked As String = "a text to compress, a text to compress"
        ' The printed check compares the text after both calls with the original, so it is True
        ' when the round trip gives the text back.
        Sal.SalStrCompress(sPacked)
        Dim sUnpacked As String = sPacked
        Sal.SalStrUncompress(sUnpacked)
        Console.WriteLine("Strings: " & sUpper & ", " & sRight & ", length " & Sal.StrLength(sUnpacked) & ", compressed round trip " & (sUnpacked = "a text to compress, a text to compress").ToString())

        ' A file written and read back by handle
        Dim sFile As String = IO.Path.GetTempPath().Replace("/"c, "\"c) & "runtime_example.txt"
        ' Open fills hFile with the handle that PutStr, GetStr and Close then use.
        Dim hFile As Integer
        SalFile.Open(hFile, sFile, SalFile.OF_Create Or SalFile.OF_ReadWrite)
        SalFile.PutStr(hFile, "line one")
        SalFile.PutStr(hFile, "line two")
        SalFile.Close(hFile)
        Dim sLine As String = Nothing
        SalFile.Open(hFile, sFile, SalFile.OF_Read)
        Console.Write("File:")
        ' Each line is printed in brackets until GetStr returns False.
        While SalFile.GetStr(hFile, sLine, 100)
            Console.Write(" [" & sLine & "]")
        End While
        Console.WriteLine()
        SalFile.Close(hFile)
        ' The file is deleted after the last Close, so each run starts without it.
        SalFile.VisFileDelete(sFile)

        ' An array filled past its bound and sorted
        Dim nValues As New SalLongArray()
        ' After sorting, the loop prints 3 7 19 42, with sum 71 and max 42.
        Dim nSeed As Long() = {42, 7, 19, 3}
        For i As Integer = 0 To nSeed.Length - 1
            nValues.Value(i) = nSeed(i)
        Next
        Vis.ArraySort(nValues, SalBaseArray.SORT_Ascending)
        Console.Write("Array sorted:")
        For i As Integer = 0 To nValues.UpperBound(0)
            Console.Write(" " & nValues.Value(i))
        Next
        Console.WriteLine(", sum " & Sal.ArraySum(nValues) & ", max " & Sal.ArrayMax(nValues).ToString())

        ' Expressions evaluated at run time against a functional class object
        Dim order As SalFunctionalClass = Sal.SalObjCreateFromString("Order")
        ' The returned id ties each later evaluation to this order object, so names in the
        ' expressions refer to its fields.
        Dim contextId As String = Sal.SalContextCurrent(New SalContext(order))
        Dim nError As SalDecimal, nErrorPos As SalDecimal, nReturn As SalDecimal, sReturn As String = Nothing, dtReturn As SalDate
        ' nQuantity is 3, so this prints 5.
        Sal.SalNetCompileAndEvaluate("nQuantity + 2", nError, nErrorPos, nReturn, sReturn, dtReturn, True, contextId)
        Console.WriteLine("Evaluate nQuantity + 2 = " & nReturn.ToString())
        ' The Set changes the object's field, so the next evaluation returns Jones in sReturn.
        Sal.SalNetCompileAndEvaluate("Set sCustomer = 'Jones'", nError, nErrorPos, nReturn, sReturn, dtReturn, True, contextId)
        Sal.SalNetCompileAndEvaluate("sCustomer", nError, nErrorPos, nReturn, sReturn, dtReturn, True, contextId)
        Console.WriteLine("Evaluate Set sCustomer = 'Jones', then sCustomer = " & sReturn)
        ' The field is read by name, so this prints 12.5.
        Console.WriteLine("Late-bound nPrice = " & SalReflection.LateGetEvaluator(order, "nPrice", Nothing, True).ToString())

        ' The database query (Query.vb)
        Query.Run()
    End Sub
End Module
