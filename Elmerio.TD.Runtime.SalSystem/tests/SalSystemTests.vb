Imports System.Web.Services.Protocols

''' <summary>
''' A functional class of a SAL program, as the compiler emits it: variables are public fields.
''' </summary>
Public Class Account
    Inherits SalFunctionalClass
    ''' <summary>
    ''' The fields cover each kind of value the evaluator and late binding must handle: SalDecimal,
    ''' String, SalDate, Long, an Object holding a DateTime, and an Object that is never set.
    ''' </summary>
    Public nCount As SalDecimal = New SalDecimal(10D)
    Public sName As String = "acct"
    Public dtOpened As SalDate = New SalDate(New DateTime(2024, 3, 15))
    Public nLimit As Long = 7
    Public vStamp As Object = New DateTime(2024, 4, 1)
    ''' <summary>
    ''' Left as Nothing so the evaluator can be checked to return 0 with no error for an unset
    ''' variant.
    ''' </summary>
    Public vUnset As Object

    ''' <summary>
    ''' Called by name from an evaluated expression ("Twice(nLimit)"), so the evaluator must find
    ''' public methods and pass a Long field as a SalDecimal argument.
    ''' </summary>
    Public Function Twice(ByVal n As SalDecimal) As SalDecimal
        Return New SalDecimal(n.Value * 2)
    End Function
End Class

''' <summary>
''' A class whose delegation link is not set yet.
''' </summary>
Public Class Branch
    ''' <summary>
    ''' Parent is never assigned. ObjIsDerived on a Branch with this link unset is expected to
    ''' return False against Quotes.
    ''' </summary>
    <SalDelegationLink> Public Parent As Account
End Class

''' <summary>
''' A web service class. Its public field is read and written through LateGet and LateSet, the same
''' way a functional class's fields are.
''' </summary>
Public Class Quotes
    Inherits SalWebService
    Public sSymbol As String = "ELM"
End Class

Public Class StringJobTests
    <Fact>
    Public Sub StringFunctions()
        Dim text As String = "Hello SAL world, hello SAL world"
        Dim packed As String = text
        ' Both calls work in place through ByRef. Compression must change the text, and
        ' uncompression must restore it exactly.
        Assert.True(Sal.SalStrCompress(packed))
        Assert.NotEqual(text, packed)
        Assert.True(Sal.SalStrUncompress(packed))
        Assert.Equal(text, packed)

        Dim result As String = Nothing
        ' StrUpper, StrLower and StrRight each return the length of the result and pass the text
        ' back through the ByRef argument.
        Assert.Equal(5L, Sal.StrUpper("hello", result))
        Assert.Equal("HELLO", result)
        Assert.Equal(3L, Sal.StrLower("ABC", result))
        Assert.Equal("abc", result)
        Assert.Equal(3L, Sal.StrRight("abcdef", 3, result))
        Assert.Equal("def", result)
        Assert.Equal(4L, Sal.StrLength("four"))

        ' A bracketed index is accepted as part of an identifier, but a leading digit is not.
        Assert.True(Sal.SalStrIsValidIdentifierName("df_Name[1]"))
        Assert.False(Sal.SalStrIsValidIdentifierName("1abc"))

        ' SalHStringToNumber keeps the text and returns a number for it. SalNumberToHString gives
        ' the text back, and the number one past it gives an empty string rather than failing.
        Dim handle As Long = Sal.SalHStringToNumber("kept text")
        Assert.Equal("kept text", Sal.SalNumberToHString(New SalLong(handle)))
        Assert.Equal(String.Empty, Sal.SalNumberToHString(New SalLong(handle + 1)))

        Assert.Equal("yes", Vis.StrChoose(True, "yes", "no"))
        ' Encode replaces Value with the Base64 text of the bytes, and Decode turns it back into
        ' the same three bytes.
        Dim b64 As New SalBase64String(String.Empty)
        b64.Encode(New Byte() {1, 2, 255})
        Assert.Equal("AQL/", b64.Value)
        Assert.Equal(New Byte() {1, 2, 255}, b64.Decode())
    End Sub

    <Fact>
    Public Sub StrRightBeyondLengthAndUncompressOfPlainText()
        Dim result As String = Nothing
        ' A length past the end gives the whole string, and a length of 0 gives an empty one.
        Sal.StrRight("ab", 5, result)
        Assert.Equal("ab", result)
        Sal.StrRight("ab", 0, result)
        Assert.Equal("", result)
        Dim notPacked As String = "not base64!"
        ' Text that is not compressed data makes SalStrUncompress return False and leaves the
        ' string untouched.
        Assert.False(Sal.SalStrUncompress(notPacked))
        Assert.Equal("not base64!", notPacked)
    End Sub
End Class

Public Class FileJobTests
    ''' <summary>
    ''' A fresh folder, named the way a SAL program names paths (backslashes; MONO_IOMAP maps them).
    ''' </summary>
    Private Shared Function TempDir() As String
        ' The GUID in the name keeps parallel tests and reruns from sharing a folder.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "salsys_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        ' Every later path is built by appending "\" and a name to this result, so the separator
        ' must match throughout.
        Return dir.Replace("/"c, "\"c)
    End Function

    <Fact>
    Public Sub FileIOByHandle()
        Dim dir As String = TempDir()
        Dim name As String = dir & "\data.txt"
        Dim hFile As Integer
        ' The new handle comes back through hFile, and every following call uses it until Close.
        Assert.True(SalFile.Open(hFile, name, SalFile.OF_Create Or SalFile.OF_ReadWrite))
        Assert.True(SalFile.PutStr(hFile, "first line"))
        Assert.True(SalFile.PutStr(hFile, "second"))
        Assert.True(SalFile.Close(hFile))

        Assert.True(SalFile.Open(hFile, name, SalFile.OF_Read))
        Dim line As String = Nothing
        ' GetStr returns the line without its line end, with 100 as the length limit. The third
        ' call returns False because no lines remain.
        Assert.True(SalFile.GetStr(hFile, line, 100))
        Assert.Equal("first line", line)
        Assert.True(SalFile.GetStr(hFile, line, 100))
        Assert.Equal("second", line)
        Assert.False(SalFile.GetStr(hFile, line, 100))
        ' Byte 6 of "first line" is the start of "line", so a 4-byte Read returns that word and
        ' the count 4.
        Assert.True(SalFile.SeekPosition(hFile, 6, SalFile.FILE_SeekBegin))
        Assert.Equal(6L, SalFile.Tell(hFile))
        Dim buffer As String = Nothing
        Assert.Equal(4L, SalFile.Read(hFile, buffer, 4))
        Assert.Equal("line", buffer)
        Assert.True(SalFile.Close(hFile))

        Dim copy As String = dir & "\copy.txt"
        ' The copy keeps the CR LF that PutStr wrote after each line.
        Assert.Equal(SalFile.FILE_CopyOK, SalFile.Copy(name, copy, False))
        Assert.Equal("first line" & vbCrLf & "second" & vbCrLf, File.ReadAllText(copy))
        ' Opening an existing file with OF_Create alone empties it, so after one PutStr the copy
        ' holds only "new" and its line end.
        Assert.True(SalFile.Open(hFile, copy, SalFile.OF_Create))
        Assert.True(SalFile.PutStr(hFile, "new"))
        Assert.True(SalFile.Close(hFile))
        Assert.Equal("new" & vbCrLf, File.ReadAllText(copy))

        ' A CR that ends an eight-byte block with no LF after it is one data byte.
        File.WriteAllText(name, "abcdefg" & vbCr & "hijklmnopq" & vbCrLf)
        Assert.True(SalFile.Open(hFile, name, SalFile.OF_Read))
        Assert.True(SalFile.GetStr(hFile, line, 100))
        ' "abcdefg" plus CR is 8 bytes. That CR is not followed by LF, so it stays in the line,
        ' and only the final CR LF ends the line.
        Assert.Equal("abcdefg" & vbCr & "hijklmnopq", line)
        Assert.True(SalFile.Close(hFile))

        Dim subDir As String = dir & "\sub"
        Assert.True(SalFile.CreateDirectory(subDir))
        Assert.True(Directory.Exists(subDir))
        Assert.True(SalFile.RemoveDirectory(subDir))
        Assert.False(Directory.Exists(subDir))
        ' The recursive delete removes the whole temporary folder and everything in it.
        Directory.Delete(dir, True)
    End Sub

    <Fact>
    Public Sub FileSystemAndProfileHelpers()
        Dim dir As String = TempDir()
        Dim src As String = dir & "\a.txt"
        File.WriteAllText(src, "x")
        ' The Vis file functions return the number of files they handled, so a single name gives
        ' 1.
        Assert.Equal(1L, SalFile.VisFileCopy(src, dir & "\b.txt"))
        Assert.Equal(1L, SalFile.VisFileRename(dir & "\b.txt", dir & "\c.txt"))
        Assert.True(File.Exists(dir & "\c.txt"))
        Assert.False(File.Exists(dir & "\b.txt"))
        ' An existing full path is found and returned exactly as given.
        Assert.Equal(dir & "\c.txt", SalFile.VisFileFind(dir & "\c.txt"))

        Dim files As New SalArray(Of String)()
        ' Only a.txt and c.txt remain, because b.txt was renamed, so the count is 2.
        Assert.Equal(2L, SalFile.VisDosEnumFiles(dir & "\*.txt", SalFile.FA_Standard, files))

        Dim deep As String = dir & "\x\y"
        ' One call creates both x and its subfolder y.
        SalFile.VisDosMakeAllDir(deep)
        Assert.True(Directory.Exists(deep))
        ' A "*.*" target keeps each source name, so both .txt files are copied into x.
        Assert.Equal(2L, SalFile.VisFileCopy(dir & "\*.txt", dir & "\x\*.*"))
        Assert.True(File.Exists(dir & "\x\c.txt"))
        ' The wildcard rename moves c.txt into y under its own name. VisFileExpand then copies it
        ' back into x as a plain file.
        Assert.Equal(1L, SalFile.VisFileRename(dir & "\x\c*", dir & "\x\y\*.*"))
        Assert.True(File.Exists(dir & "\x\y\c.txt"))
        Assert.Equal(1L, SalFile.VisFileExpand(dir & "\x\y\c*", dir & "\x\*.*"))
        Assert.True(File.Exists(dir & "\x\c.txt"))
        ' A name with no extension takes the target extension whole.
        File.WriteAllText(dir & "\x\readme", "r")
        ' "readme" has no extension, so each call gives it the target's extension whole. The
        ' rename leaves it as y\readme.txt.
        Assert.Equal(1L, SalFile.VisFileCopy(dir & "\x\read*", dir & "\x\y\*.bak"))
        Assert.Equal(1L, SalFile.VisFileExpand(dir & "\x\read*", dir & "\x\y\*.old"))
        Assert.Equal(1L, SalFile.VisFileRename(dir & "\x\read*", dir & "\x\y\*.txt"))
        Assert.True(File.Exists(dir & "\x\y\readme.txt"))
        Dim dirs As New SalArray(Of String)()
        ' At this point x is the only folder directly inside dir.
        Assert.Equal(1L, SalFile.VisDosEnumDirs(dir & "\*", dirs))

        Dim drive As String = Nothing, folder As String = Nothing, base As String = Nothing, ext As String = Nothing
        ' The extension keeps its dot, and VisDosMakePath rebuilds the exact original path from
        ' the four parts.
        Assert.True(SalFile.VisDosSplitPath(src, drive, folder, base, ext))
        Assert.Equal("a", base)
        Assert.Equal(".txt", ext)
        Assert.Equal(src, SalFile.VisDosMakePath(drive, folder, base, ext))
        ' Only the last segment is split at its dot. The ".txt" inside the folder name stays in
        ' folder, which keeps its leading and trailing backslashes.
        Assert.True(SalFile.VisDosSplitPath("c:\old.txt\d.txt", drive, folder, base, ext))
        Assert.Equal({"c:", "\old.txt\", "d", ".txt"}, {drive, folder, base, ext})
        ' A relative path with no drive still gives a folder that ends with its separator.
        Assert.True(SalFile.VisDosSplitPath("data\a", drive, folder, base, ext))
        Assert.Equal("data\", folder)

        ' A file only in the last PATH folder is found.
        Dim oldPath As String = Environment.GetEnvironmentVariable("PATH")
        ' PATH is set Windows-style with ';'. a.txt exists only in the second entry, so the search
        ' must go past the first entry. PATH is process-wide, so it is restored in the Finally.
        Environment.SetEnvironmentVariable("PATH", deep & ";" & dir)
        Try
            Assert.Equal(dir & "\a.txt", SalFile.VisFileFind("a.txt"))
        Finally
            Environment.SetEnvironmentVariable("PATH", oldPath)
        End Try

        ' The attribute is cleared again after the check, because a read-only file would block the
        ' Directory.Delete at the end.
        SalFile.VisFileSetAttribute(src, SalFile.FA_ReadOnly, True)
        Assert.NotEqual(0L, SalFile.VisFileGetAttribute(src) And SalFile.FA_ReadOnly)
        SalFile.VisFileSetAttribute(src, SalFile.FA_ReadOnly, False)

        Dim ini As String = dir & "\app.ini"
        ' GetProfileString returns the length of the value it read (5 here) and falls back to the
        ' given default when the key is missing.
        Assert.True(SalFile.SetProfileString("Main", "User", "alice", ini))
        Dim value As String = Nothing
        Assert.Equal(5L, SalFile.GetProfileString("Main", "User", "none", value, ini))
        Assert.Equal("alice", value)
        SalFile.GetProfileString("Main", "Missing", "none", value, ini)
        Assert.Equal("none", value)

        ' A fresh section name keeps registry entries from different runs apart. The returned 4 is
        ' the length of "blue".
        Dim section As String = "SalSystemTests" & Guid.NewGuid().ToString("N")
        Assert.True(SalFile.SetRegistryString(section, "Color", "blue"))
        Assert.Equal(4L, SalFile.GetRegistryString(section, "Color", "none", value))
        Assert.Equal("blue", value)
        ' The INI value still reads the same after the registry write.
        SalFile.GetProfileString("Main", "User", "none", value, ini)
        Assert.Equal("alice", value)

        Assert.Equal(1L, SalFile.VisFileDelete(dir & "\c.txt"))
        Assert.False(File.Exists(dir & "\c.txt"))

        ' A plain file is copied; a cabinet goes to expand.exe and is never copied as it is.
        Assert.Equal(1L, SalFile.VisFileExpand(src, dir & "\e.txt"))
        File.WriteAllText(dir & "\p.cab", "MSCF0000")
        ' Only the absence of p.txt is checked; the return value of this call is not.
        SalFile.VisFileExpand(dir & "\p.cab", dir & "\p.txt")
        Assert.False(File.Exists(dir & "\p.txt"))
        Directory.Delete(dir, True)
    End Sub

    <Fact>
    Public Sub FileCallsGiveTheirCountsAndCloseTheirFiles()
        Dim dir As String = TempDir()
        Dim five As String = dir & "\five.txt"
        File.WriteAllText(five, "12345")
        Dim hFile As Integer, buffer As String = Nothing
        ' Read asks for up to 20 bytes but returns 5, the number actually read.
        Assert.True(SalFile.Open(hFile, five, SalFile.OF_Read Or SalFile.OF_Share_Exclusive))
        Assert.Equal(5L, SalFile.Read(hFile, buffer, 20))
        Assert.Equal("12345", buffer)
        Assert.True(SalFile.Close(hFile))

        ' A plain file opened after a UTF-16 one under the same number is written one byte a character.
        Assert.True(SalFile.Open(hFile, dir & "\wide.txt", SalFile.OF_Create Or SalFile.OF_ReadWrite Or SalFile.OF_UTF16))
        Assert.True(SalFile.PutStr(hFile, "Tor 5"))
        Assert.True(SalFile.Close(hFile))
        Assert.True(SalFile.Open(hFile, dir & "\plain.txt", SalFile.OF_Create Or SalFile.OF_ReadWrite))
        Assert.True(SalFile.PutStr(hFile, "Tor 6"))
        Assert.True(SalFile.Close(hFile))
        ' 7 bytes is five characters plus CR LF at one byte each. If the UTF-16 setting carried
        ' over from the earlier handle with the same number, the file would be 14 bytes.
        Assert.Equal(7L, New FileInfo(dir & "\plain.txt").Length)

        ' The appended sources are closed again, so they can be copied over.
        Assert.Equal(1L, SalFile.VisFileAppend(five, dir & "\all.log"))
        Assert.Equal(1L, SalFile.VisFileAppend(dir & "\fiv*.txt", dir & "\all.log"))
        ' This overwrite of five.txt succeeds only if both appends released the file.
        Assert.Equal(SalFile.FILE_CopyOK, SalFile.Copy(dir & "\plain.txt", five, True))
        Assert.StartsWith("12345", File.ReadAllText(dir & "\all.log"))

        File.WriteAllText(dir & "\teil1.txt", "1")
        File.WriteAllText(dir & "\teil2.txt", "2")
        ' The wildcard matches both teil files, so setting and clearing each report 2.
        Assert.Equal(2L, SalFile.VisFileSetAttribute(dir & "\teil*.txt", SalFile.FA_ReadOnly, True))
        Assert.Equal(2L, SalFile.VisFileSetAttribute(dir & "\teil*.txt", SalFile.FA_ReadOnly, False))
        File.WriteAllText(dir & "\one.bak", "1")
        File.WriteAllText(dir & "\two.bak", "2")
        Assert.Equal(2L, SalFile.VisFileDelete(dir & "\*.bak"))
        Assert.Empty(Directory.GetFiles(dir, "*.bak"))

        For Each name As String In {"a", "b1", "b2"}
            Directory.CreateDirectory(dir & "\" & name)
        Next
        Dim names As New SalArray(Of String)()
        ' "b*" matches b1 and b2 but not a.
        Assert.Equal(2L, SalFile.VisDosEnumDirs(dir & "\b*", names))
        Dim drives As New SalArray(Of String)()
        Dim driveCount As Long = SalFile.VisDosEnumDrives(drives)
        ' A second call into the same array must return the same count as the first.
        Assert.Equal(driveCount, SalFile.VisDosEnumDrives(drives))
        Directory.Delete(dir, True)
    End Sub

    <Fact>
    Public Sub OpenOfMissingFileForReadFails()
        Dim hFile As Integer
        ' A missing file opened only for reading makes Open return False.
        Assert.False(SalFile.Open(hFile, Path.GetTempPath() & Guid.NewGuid().ToString("N") & ".none", SalFile.OF_Read))
    End Sub
End Class

Public Class ArrayJobTests
    <Fact>
    Public Sub SalArraysGrowSumSortAndFind()
        ' Assigning past the end grows the array. Index 20 gives 21 elements, and the unset
        ' elements hold 0.
        Dim numbers As New DecimalArray()
        numbers.Value(0) = 4D
        numbers.Value(1) = 1D
        numbers.Value(20) = 5D
        Assert.Equal(20, numbers.UpperBound(0))
        ' The sum is 4+1+5 = 10. The unset elements make the minimum 0, and the average divides by
        ' all 21 elements.
        Assert.Equal(10D, Sal.ArraySum(numbers))
        Assert.Equal(5D, Sal.ArrayMax(numbers).Value)
        Assert.Equal(0D, Sal.ArrayMin(numbers).Value)
        Assert.Equal(10D / 21D, Sal.ArrayAvg(numbers).Value)

        Dim lower As New SalDecimal(0D), upper As New SalDecimal(0D)
        ' A nonzero result means success, and the bounds come back through the ByRef SalDecimals.
        Assert.NotEqual(0L, Sal.QueryArrayBounds(numbers, lower, upper))
        Assert.Equal(20D, upper.Value)

        Dim longs As New SalLongArray()
        longs.Value(0) = 30
        longs.Value(1) = 10
        longs.Value(2) = 20
        Vis.ArraySort(longs, SalBaseArray.SORT_Ascending)
        Assert.Equal(New Long() {10, 20, 30}, {longs.Value(0), longs.Value(1), longs.Value(2)})
        ' ArrayFindNumber returns the zero-based index of the match (30 is at 2 after the sort)
        ' and -1 when the value is absent.
        Assert.Equal(2L, Vis.ArrayFindNumber(longs, New SalDecimal(30D)))
        Assert.Equal(-1L, Vis.ArrayFindNumber(longs, New SalDecimal(99D)))

        Dim names As New SalArray(Of String)()
        names(0) = "b"
        names(1) = "a"
        Vis.ArraySort(names, SalBaseArray.SORT_Ascending)
        Assert.Equal("a", names(0))
        Assert.Equal(-1L, names.VisArrayFindNumber(Nothing))

        ' Text already in order sorts without one nested call per element.
        Dim ordered As New StringArray()
        ' 100000 six-digit strings that are already in ascending order. Both sorts return the
        ' element count, and the descending sort puts "099999" first.
        For index As Integer = 0 To 99999
            ordered(index) = index.ToString("D6")
        Next
        Assert.Equal(100000L, Vis.ArraySort(ordered, SalBaseArray.SORT_Ascending))
        Assert.Equal(100000L, Vis.ArraySort(ordered, SalBaseArray.SORT_Descending))
        Assert.Equal({"099999", "000000"}, {ordered(0), ordered(99999)})
    End Sub

    <Fact>
    Public Sub MinimumAndMaximumOfNullElementAreNull()
        Dim numbers As New SalDecimalArray()
        numbers(0) = New SalDecimal(3D)
        numbers(1) = SalDecimal.Null
        ' A single null element makes both the minimum and the maximum null, for SalDecimalArray
        ' and for the generic numeric array alike.
        Assert.True(Sal.ArrayMin(numbers).IsNull)
        Assert.True(Sal.ArrayMax(numbers).IsNull)
        Dim generic As New SalNumericArray(Of SalDecimal)()
        generic(0) = New SalDecimal(-5D)
        generic(1) = SalDecimal.Null
        Assert.True(Sal.ArrayMax(generic).IsNull)

        ' A sort moves the null state with its element.
        numbers(2) = New SalDecimal(5D)
        ' The values 3, null and 5 sort descending as 5, 3, null, so the null ends up at index 2.
        Vis.ArraySort(numbers, SalBaseArray.SORT_Descending)
        Assert.True(numbers(2).IsNull)
    End Sub

    <Fact>
    Public Sub TwoDimensionalSumAndBoundsQueries()
        ' The constructor arguments are counts, so dimension 2 has upper bound 2. Dimensions are
        ' numbered from 1, so dimension 3 does not exist and the call returns False. The sum is
        ' 1+6 = 7.
        Dim grid As New LongArray(2, 3)
        grid(1, 2) = 6
        grid(0, 0) = 1
        Assert.Equal(7D, Sal.ArraySum(grid))
        Dim bound As New SalLong(0L)
        Assert.True(grid.GetUpperBound(2, bound))
        Assert.Equal(2L, bound.Value)
        Assert.False(grid.GetUpperBound(3, bound))

        ' Emptying the array keeps the other dimensions' bounds.
        Dim table As New LongArray(New Bounds(0, 2), New Bounds(1, 3))
        ' An upper bound of -1 on dimension 1 empties the array. UpperBound(1) reads the second
        ' dimension, whose bound of 3 survives.
        Assert.True(Sal.ArraySetUpperBound(table, 1, -1))
        Assert.Equal(3, table.UpperBound(1))
        Dim fromOne As New LongArray(New Bounds(1, 3))
        ' An array that starts at 1 is also emptied by -1, leaving Count at 0.
        Assert.True(Sal.ArraySetUpperBound(fromOne, 1, -1))
        Assert.Equal(0, fromOne.Count)
        ' Growing the second dimension keeps elements of a type that has no case of its own.
        Dim blobs As New ByteArrayArray(2, 2)
        blobs(1, 1) = New Byte() {7}
        ' The 2x2 array has an upper bound of 1 in dimension 2. Raising it to 3 must keep the byte
        ' array stored at (1,1).
        Assert.True(Sal.ArraySetUpperBound(blobs, 2, 3))
        Assert.Equal(New Byte() {7}, blobs(1, 1))
    End Sub

    <Fact>
    Public Sub FillMakesCountElementsAndSortGivesTheirCount()
        Dim decimals As New DecimalArray(), longs As New LongArray(), salDecimals As New SalDecimalArray()
        Dim salLongs As New SalLongArray(), strings As New StringArray(), dates As New SalDateArray()
        Dim salDates As New SalArray(Of SalDate)()
        Dim day As New SalDate(New DateTime(2024, 5, 1))
        ' A count of 3 fills indexes 0 to 2, so each upper bound is 2 and each numeric sum is 3 ×
        ' 7 = 21.
        Assert.True(Vis.ArrayFillNumber(decimals, New SalDecimal(7D), 3))
        Assert.True(Vis.ArrayFillNumber(longs, New SalDecimal(7D), 3))
        Assert.True(Vis.ArrayFillNumber(salDecimals, New SalDecimal(7D), 3))
        Assert.True(Vis.ArrayFillNumber(salLongs, New SalLong(7L), 3))
        Assert.True(Vis.ArrayFillString(strings, "x", 3))
        Assert.True(Vis.ArrayFillDateTime(dates, day, 3))
        Assert.True(Vis.ArrayFillDateTime(salDates, day, 3))
        Dim lower As New SalDecimal(0D), upper As New SalDecimal(0D)
        For Each filled As SalBaseArray In New SalBaseArray() {decimals, longs, salDecimals, salLongs, strings, dates, salDates}
            Assert.NotEqual(0L, Sal.QueryArrayBounds(filled, lower, upper))
            Assert.Equal(2D, upper.Value)
        Next
        For Each filled As SalBaseArray In New SalBaseArray() {decimals, longs, salDecimals, salLongs}
            Assert.Equal(21D, Sal.ArraySum(filled))
        Next

        Assert.Equal(3L, Vis.ArraySort(decimals, SalBaseArray.SORT_Descending))
        Assert.Equal(3L, Vis.ArraySort(longs, SalBaseArray.SORT_Descending))
        Assert.Equal(3L, Vis.ArraySort(salDecimals, SalBaseArray.SORT_Descending))
        ' The values become 1, 7, 7, so a descending sort moves the 1 to index 2.
        salLongs.Value(0) = 1
        Assert.Equal(3L, Vis.ArraySort(salLongs, SalBaseArray.SORT_Descending))
        Assert.Equal(1L, salLongs.Value(2))
        Assert.Equal(3L, Vis.ArraySort(strings, SalBaseArray.SORT_Descending))
        Assert.Equal(3L, Vis.ArraySort(dates, SalBaseArray.SORT_Descending))

        ' Two-dimensional arrays are not sorted, and ArraySort returns -1 for each of them.
        For Each grid As Object In New Object() {New DecimalArray(2, 2), New LongArray(2, 2), New SalDecimalArray(2, 2), New SalLongArray(2, 2), New StringArray(2, 2)}
            Assert.Equal(-1L, Vis.ArraySort(grid, SalBaseArray.SORT_Descending))
        Next
    End Sub
End Class

Public Class EvaluationJobTests
    ''' <summary>
    ''' Registers a SalContext over the target, receives an id for it from SalContextCurrent, and
    ''' evaluates the expression against that id. The error position is not checked.
    ''' </summary>
    Private Shared Function Evaluate(ByVal expression As String, ByVal target As Object, ByRef nError As SalDecimal, ByRef nReturn As SalDecimal, ByRef strReturn As String, ByRef dtReturn As SalDate) As Long
        Dim contextId As String = Sal.SalContextCurrent(New SalContext(CType(target, IVariableLookup)))
        Dim nErrorPos As SalDecimal
        Return Sal.SalNetCompileAndEvaluate(expression, nError, nErrorPos, nReturn, strReturn, dtReturn, True, contextId)
    End Function

    <Fact>
    Public Sub CompileAndEvaluateAgainstFunctionalClassFields()
        Dim acct As New Account()
        Dim nError As New SalDecimal(0D), nReturn As SalDecimal, strReturn As String = Nothing, dtReturn As SalDate

        ' 10 + 5 - 2 = 13. 10 * 3 / 4 = 7.5, so division keeps the decimal part.
        Assert.Equal(SalEvaluator.EVAL_Number, Evaluate("nCount + 5 - 2", acct, nError, nReturn, strReturn, dtReturn))
        Assert.Equal(13D, nReturn.Value)
        Assert.Equal(SalEvaluator.EVAL_Number, Evaluate("nCount * 3 / 4", acct, nError, nReturn, strReturn, dtReturn))
        Assert.Equal(7.5D, nReturn.Value)
        Assert.Equal(SalEvaluator.EVAL_String, Evaluate("sName", acct, nError, nReturn, strReturn, dtReturn))
        Assert.Equal("acct", strReturn)
        Assert.Equal(SalEvaluator.EVAL_Date, Evaluate("dtOpened", acct, nError, nReturn, strReturn, dtReturn))
        Assert.Equal(New DateTime(2024, 3, 15), dtReturn.Value)
        ' An Object field that holds a DateTime evaluates as a date.
        Assert.Equal(SalEvaluator.EVAL_Date, Evaluate("vStamp", acct, nError, nReturn, strReturn, dtReturn))
        Assert.Equal(New DateTime(2024, 4, 1), dtReturn.Value)
        ' An unset Object gives a result of 0 and leaves nError at 0.
        Assert.Equal(0L, Evaluate("vUnset", acct, nError, nReturn, strReturn, dtReturn))
        Assert.Equal(0D, nError.Value)

        ' Set writes into the object's field: nLimit 7 + 1 = 8 goes into nCount. String literals
        ' use single quotes.
        Assert.Equal(SalEvaluator.EVAL_Set, Evaluate("Set nCount = nLimit + 1", acct, nError, nReturn, strReturn, dtReturn))
        Assert.Equal(8D, acct.nCount.Value)
        Assert.Equal(SalEvaluator.EVAL_Set, Evaluate("Set sName = 'renamed'", acct, nError, nReturn, strReturn, dtReturn))
        Assert.Equal("renamed", acct.sName)

        ' If reports 0 in nReturn for a zero value (8 - 8) and 1 for a nonzero one (nCount is 8).
        Assert.Equal(SalEvaluator.EVAL_If, Evaluate("If nCount - 8", acct, nError, nReturn, strReturn, dtReturn))
        Assert.Equal(0D, nReturn.Value)
        Assert.Equal(SalEvaluator.EVAL_If, Evaluate("If nCount", acct, nError, nReturn, strReturn, dtReturn))
        Assert.Equal(1D, nReturn.Value)

        nError = New SalDecimal(0D)
        ' An unknown name gives a result of 0 and sets nError to 2.
        Assert.Equal(0L, Evaluate("nMissing + 1", acct, nError, nReturn, strReturn, dtReturn))
        Assert.Equal(2D, nError.Value)
    End Sub

    <Fact>
    Public Sub LiteralsConstantsAndParseErrors()
        Dim acct As New Account()
        Dim nError As New SalDecimal(0D), nReturn As SalDecimal, strReturn As String = Nothing, dtReturn As SalDate
        ' FILE_SeekEnd resolves as a named constant. The result 3.5 means it equals 2.
        Assert.Equal(SalEvaluator.EVAL_Number, Evaluate("FILE_SeekEnd + 1.5", acct, nError, nReturn, strReturn, dtReturn))
        Assert.Equal(3.5D, nReturn.Value)
        Assert.Equal(SalEvaluator.EVAL_Date, Evaluate("2023-12-31", acct, nError, nReturn, strReturn, dtReturn))
        Assert.Equal(New DateTime(2023, 12, 31), dtReturn.Value)
        Assert.Equal(SalEvaluator.EVAL_Number, Evaluate("NUMBER_Null", acct, nError, nReturn, strReturn, dtReturn))
        Assert.True(nReturn.IsNull)
        ' This is a fresh Account, so the expression is 10 + Twice(7) = 24, with the "this."
        ' prefix accepted.
        Assert.Equal(SalEvaluator.EVAL_Number, Evaluate("this.nCount + Twice(nLimit)", acct, nError, nReturn, strReturn, dtReturn))
        Assert.Equal(24D, nReturn.Value)
        ' An incomplete expression returns 0 and a nonzero error. An unknown context id also
        ' returns 0.
        Assert.Equal(0L, Evaluate("nCount +", acct, nError, nReturn, strReturn, dtReturn))
        Assert.NotEqual(0D, nError.Value)
        Assert.Equal(0L, Sal.SalNetCompileAndEvaluate("1", nError, nReturn, nReturn, strReturn, dtReturn, True, "no such context"))
    End Sub
End Class

Public Class LateBindingJobTests
    <Fact>
    Public Sub LateGetAndSetThroughReflection()
        Dim acct As New Account()
        Assert.Equal("acct", SalReflection.LateGetEvaluator(acct, "sName", Nothing, True))
        ' The Decimal 42 is converted to fit the Long field.
        Assert.True(SalReflection.LateSetEvaluator(acct, "nLimit", 42D, Nothing, True))
        Assert.Equal(42L, acct.nLimit)
        acct.LateSet("sName", "late")
        Assert.Equal("late", acct.LateGet("sName"))
        ' An unknown member name throws SalReflectionException.
        Assert.Throws(Of SalReflectionException)(Function() SalReflection.LateGetEvaluator(acct, "nope", Nothing, True))
        Assert.True(SalReflection.ObjIsDerived(acct, GetType(SalFunctionalClass)))
        Assert.False(SalReflection.ObjIsDerived(New Branch(), GetType(Quotes)))
        ' ObjGetType returns the class name without its namespace.
        Assert.Equal("Account", SalReflection.ObjGetType(acct))
    End Sub

    ''' <summary>
    ''' A hosted program (a web service) has no entry assembly: a fresh application domain runs it.
    ''' </summary>
    <Fact>
    Public Sub ObjCreateFromStringFindsTheCallersClass()
        ' The new domain reuses this domain's setup so the same assemblies resolve there. It is
        ' unloaded in the Finally even if the callback fails.
        Dim hosted As AppDomain = AppDomain.CreateDomain("hosted", Nothing, AppDomain.CurrentDomain.SetupInformation)
        Try
            hosted.DoCallBack(AddressOf Global.HostedService.Host.CreateLedgers)
            ' Results cross the domain boundary only as the string stored with SetData.
            Assert.Equal("HostedService.Ledger 5 Nothing", hosted.GetData("created"))
        Finally
            AppDomain.Unload(hosted)
        End Try
    End Sub

End Class

Public Class ExceptionTraceJobTests
    <Fact>
    Public Sub ProcessExceptionAndTraceFile()
        Try
            Throw New InvalidOperationException("boom")
        Catch ex As Exception
            ' The window name and message number given here are the values SalGetLastException
            ' must report back, together with the exception's message and at least one stack
            ' entry.
            Sal.ProcessException(ex, "frmMain", 1024)
        End Try
        Dim lastWindow As String = Nothing, lastMsg As Long, message As String = Nothing
        Dim stack As New SalArray(Of String)()
        Assert.True(Sal.SalGetLastException(lastWindow, lastMsg, message, stack))
        Assert.Equal("frmMain", lastWindow)
        Assert.Equal(1024L, lastMsg)
        Assert.Equal("boom", message)
        Assert.True(stack.Count(0) > 0)

        Dim traceFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".log")
        ' After this start, a level 1 trace is written and reported True, while a level 3 trace is
        ' skipped and reported False.
        Sal.SalStartTrace(0, traceFile, True)
        Assert.True(Sal.SalTrace(1, "traced line"))
        Assert.False(Sal.SalTrace(3, "not traced"))
        ' Tracing is ended before the file is read back.
        Sal.SalEndTrace()
        Dim written As String = File.ReadAllText(traceFile)
        Assert.Contains("traced line", written)
        Assert.DoesNotContain("not traced", written)
        File.Delete(traceFile)
    End Sub
End Class

Public Class EnvironmentJobTests
    <Fact>
    Public Sub ColoursAndDebugTiming()
        Dim red As SalDecimal, green As SalDecimal, blue As SalDecimal
        ' &H123456 splits into 0x12 = 18 red, 0x34 = 52 green and 0x56 = 86 blue.
        Assert.True(Sal.SalColorToRGB(&H123456, red, green, blue))
        Assert.Equal({18D, 52D, 86D}, {red.Value, green.Value, blue.Value})
        Dim window As System.Drawing.Color = System.Drawing.SystemColors.Window
        ' The expected value packs the system window colour with red in the highest of the three
        ' bytes.
        Assert.Equal((CLng(window.R) << 16) + (CLng(window.G) << 8) + window.B, Sal.SalColorGetSysColor(&H10000000))
        Assert.Equal(0L, Sal.SalColorGetSysColor(12345))
        Sal.VisDebugBeginTime()
        ' VisDebugSetTime is called after VisDebugBeginTime and returns True.
        Assert.True(Sal.VisDebugSetTime("step"))
    End Sub
End Class

Public Class WebServiceJobTests
    <Fact>
    Public Sub WebServiceLateBindingAndSoapFault()
        Dim service As New Quotes()
        Assert.Equal("ELM", service.LateGet("sSymbol"))
        service.LateSet("sSymbol", "XYZ")
        Assert.Equal("XYZ", service.sSymbol)
        ' The fault carries the given text as its message and the server fault code.
        Dim fault As SoapException = Assert.Throws(Of SoapException)(Function() Sal.SalThrowSoapFault("bad input"))
        Assert.Equal("bad input", fault.Message)
        Assert.Equal(SoapException.ServerFaultCode, fault.Code)
    End Sub
End Class

' The hosted program's own classes: a namespace outside Elmerio.TD.Runtime, as the lookup needs.
Namespace Global.HostedService
    ''' <summary>
    ''' The class lies outside the runtime's namespace and is looked up only by its short name
    ''' "Ledger".
    ''' </summary>
    Public Class Ledger
        Inherits SalFunctionalClass
        Public nTotal As SalDecimal = New SalDecimal(5D)
    End Class

    Public Class Host
        Public Shared Sub CreateLedgers()
            Dim ledger As SalFunctionalClass = Sal.SalObjCreateFromString("Ledger")
            ' An unknown class name gives Nothing rather than an exception.
            Dim missing As SalFunctionalClass = Sal.SalObjCreateFromString("NoSuchClass")
            ' Joins the full type name, the nTotal value and the missing-class result into one
            ' string for the test domain to read.
            AppDomain.CurrentDomain.SetData("created", ledger.GetType().FullName & " " & CStr(ledger.LateGet("nTotal").Value) & " " & If(missing Is Nothing, "Nothing", "found"))
        End Sub
    End Class
End Namespace
