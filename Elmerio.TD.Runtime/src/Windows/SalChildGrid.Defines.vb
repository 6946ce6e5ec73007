' Compiled only when TargetDb is not "GENERIC", this part of the grid maps row-flag bits to gutter
' pictures, reads cells from the DataTable's default view as strings, sorts that view by column
' binding paths, and writes grid contents to XML. WriteXMLandSchema hands off to
' WriteXMLandSchemaEx, which writes the data file and then, when asked, calls WriteSchema to write
' a matching XDR schema beside it. ExportAsXML writes a second, simpler XML layout. All three
' writers walk m_SalColumnHandler in the same order and read cell text through VisTblGetCell.
' Column and row flags appear in the files as space-separated names built by GetColumnFlagNames
' and GetRowFlagNames.
#If TargetDb <> "GENERIC" Then
Imports System.Xml
Imports Elmerio.TD.Runtime.Wpf.Emulation

Namespace Windows
Partial Public Class SalChildGrid
    Inherits DataGrid.ExtendedDataGrid
    Implements Elmerio.TD.Runtime.SalSystem.IVarLookupTopLevel

#Region "Constructor"

#Region "Fields - internal"

#End Region

#End Region

#Region "Properties"

#End Region

    ''' <summary>
    ''' Each recognised bit in intflags is tested on its own, so one call can give the same image
    ''' object to several picture properties. For example, intflags = 12 (8 + 4) sets RowNewPicture
    ''' and RowEditedPicture and returns True. intflags = 1 sets nothing and returns False, because
    ''' bit 1 is not one of the eight mapped bits.
    ''' </summary>
    Overloads Function VisTblSetRowPicture(ByVal intflags As Long, ByVal hPic As Object) As Boolean Implements ISalGrid.VisTblSetRowPicture
        Dim bSuccess As Boolean = False

        ' When hPic is Nothing, no property is touched and the result is False whatever the flags
        ' are.
        If Not hPic Is Nothing Then
            'expecting a path (SAM_File) or Icon / Bitmap
            If Not ((intflags And 8) = 0) Then
                bSuccess = True
                Me.RowNewPicture = hPic
            End If
            If Not ((intflags And 4) = 0) Then
                bSuccess = True
                Me.RowEditedPicture = hPic
            End If
            If Not ((intflags And 32) = 0) Then
                bSuccess = True
                Me.RowMarkDeletedPicture = hPic
            End If
            If Not ((intflags And 128) = 0) Then
                bSuccess = True
                Me.RowUserFlag1Picture = hPic
            End If
            If Not ((intflags And 256) = 0) Then
                bSuccess = True
                Me.RowUserFlag2Picture = hPic
            End If
            If Not ((intflags And 512) = 0) Then
                bSuccess = True
                Me.RowUserFlag3Picture = hPic
            End If
            If Not ((intflags And 1024) = 0) Then
                bSuccess = True
                Me.RowUserFlag4Picture = hPic
            End If
            If Not ((intflags And 2048) = 0) Then
                bSuccess = True
                Me.RowUserFlag5Picture = hPic
            End If
        End If

        Return bSuccess
    End Function

    ''' <summary>
    ''' The row number indexes DataTable.DefaultView directly, so it refers to the view's current
    ''' order, including any sort set by MTblSort. The column is located by its ColumnIndex position
    ''' within the view row. An invalid row or a missing column returns Nothing rather than an empty
    ''' string, while a DBNull cell returns "".
    ''' </summary>
    Function VisTblGetCell(ByVal intRow As Long, ByVal hWndColumn As SalColumn) As String Implements ISalGrid.VisTblGetCell
        ' Retrieves the contents of a cell in a Grid control.

        Dim i As Integer
        Dim strData As String = ""

        ' verify that the row and column are valid.
        If IsValidRowNumber(intRow) = False Then
            Return Nothing
        ElseIf hWndColumn Is Nothing Then
            Return Nothing
        ElseIf intRow > Me.RowCount Then
            Return Nothing
        End If

        i = hWndColumn.ColumnIndex
        ' Find the row and column; Return the data.
        If Not TypeOf DataTable.DefaultView.Item(intRow).Item(i) Is DBNull Then
            ' The cell Object is assigned straight to a String, so Visual Basic's implicit
            ' conversion turns non-string values such as numbers or dates into text.
            strData = DataTable.DefaultView.Item(intRow).Item(i)
        End If

        Return strData

    End Function

    Function MTblSetRowFlagImage(ByVal nRowFlag As Long, ByVal nImage As Object, ByVal nFlags As Long) As Boolean Implements ISalGrid.MTblSetRowFlagImage
        ' Sets pictures shown in the gutter for specified row flags.
        ' Returns TRUE on success, FALSE on failure
        '
        ' Parameters:
        '   nRowFlag - bitfield containing the Row Flag you want to change
        '      the picture for (possible values listed below).
        '   nImage = bitmap or icon image, handle or image name, or SAM File name.
        '   nFlags - bit 1 set means the grid is refreshed afterwards.
        '   Row Flag (value in decimal shown in parentheses)
        '      ROW_EDITED = 4              Row has been edited
        '      ROW_NEW = 8                   Row is new
        '      ROW_MARKDELETED = 32  Row is marked for deletion
        '      ROW_UNUSED_FLAG1 = 128        Image 1
        '      ROW_UNUSED_FLAG2 = 256        Image 2
        '      ROW_UNUSED_FLAG3 = 512        Image 3
        '      ROW_UNUSED_FLAG4 = 1024       Image 4
        '      ROW_UNUSED_FLAG5 = 2048       Image 5
        Dim bSuccess As Boolean

        ' nRowFlag is passed through unchanged, so combined flags work. For example, 4 + 8 gives
        ' the edited and new images the same picture. If no recognised bit is set, the result is
        ' False and no refresh happens.
        bSuccess = VisTblSetRowPicture(nRowFlag, nImage)
        If bSuccess Then
            ' Only bit 1 of nFlags is tested. nFlags = 3 refreshes the grid, while nFlags = 2 does
            ' not.
            If (nFlags And 1) = 1 Then
                Me.Refresh()
            End If
        End If

        MTblSetRowFlagImage = bSuccess

    End Function

    Function MTblSort(ByVal hWndACols As Elmerio.TD.Runtime.SalSystem.SalArray(Of SalColumn), ByVal naColSortFlags As Elmerio.TD.Runtime.SalSystem.SalNumericArray(Of Long)) As Boolean Implements ISalGrid.MTblSort
        ' Sorts a grid based on the values in specified column(s).
        ' NOTE: Columns are sorted in sequence, so the order in which
        ' the columns appear in the hWndACols array is important.
        ' Returns TRUE on success, FALSE on failure
        '
        ' Parameters:
        '   hWndACols - array of SalColumn objects 
        '                 that specify which columns should be sorted.
        '   naColSortFlags - array of flags;
        '                       column flag bit set means column is sorted in
        '                       descending order by that column; column
        '                       flag value 0 or bit not set means ascending.
        Dim bSuccess As Boolean = False
        Dim col As SalColumn
        Dim uCol As Integer
        Dim uFlag As Integer
        Dim strSort As String
        Dim bDESC As Boolean
        Try
            ' Get the upper bounds of the Columns and Flags array
            uCol = DirectCast(hWndACols, Elmerio.TD.Runtime.SalSystem.SalBaseArray).UpperBound(0)
            uFlag = DirectCast(naColSortFlags, Elmerio.TD.Runtime.SalSystem.SalBaseArray).UpperBound(0)
            ' Initialize our string
            strSort = String.Empty
            ' Reset boolean flag
            bDESC = False

            ' Accept any pending changes so that DataRows are in sync can sort
            Me.AcceptDSChanges(-1)

            ' Builds a DataView sort expression from the binding paths. For example, columns bound
            ' to Name and Age with flags {1, 0} produce "Name DESC,Age ASC". Null entries are
            ' skipped, but the flag index still follows position i, so skipping a column does not
            ' shift later flags.
            For i As Integer = 0 To uCol
                col = hWndACols(i)
                If Not col Is Nothing Then
                    ' The comma is added only once something is already in the string, so a
                    ' leading null column cannot produce a leading comma.
                    If Not strSort = String.Empty Then
                        strSort += ","
                    End If
                    strSort += col.m_MySalColumn.BindingPath
                    ' Only bit 1 of the flag decides the direction: 3 gives DESC and 2 gives ASC.
                    If i <= uFlag AndAlso (naColSortFlags(i) And 1) = 1 Then
                        strSort += " DESC"
                    Else
                        strSort += " ASC"
                    End If
                End If
            Next

            ' Setting the view's Sort reorders what VisTblGetCell returns for a given row index.
            ' If every column entry was null, the empty string clears any existing sort.
            Me.DataTable.DefaultView.Sort = strSort
            bSuccess = True
        Catch ex As System.Exception
            Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("SalChildGrid", "MTblSort", ex.Message, System.Diagnostics.TraceLevel.Error)
        End Try
        Return bSuccess

    End Function

    ''' <summary>
    ''' Passing 0 for both row-flag filters writes every row.
    ''' </summary>
    Function WriteXMLandSchema(ByVal sPath As String, ByVal bFrontEnd As Boolean, ByVal nWriteTypes As Long) As Boolean Implements ISalGrid.WriteXMLandSchema
        Return WriteXMLandSchemaEx(sPath, bFrontEnd, nWriteTypes, 0, 0)
    End Function

    ''' <summary>
    ''' nWriteTypes 0 writes the data file and then the schema, 1 writes only the data file, and any
    ''' other value writes nothing and returns False. A non-zero nFlagsOff excludes rows that fail
    ''' RowDoesNotHaveFlags, and a non-zero nFlagsOn excludes rows that fail RowHasFlags.
    ''' </summary>
    Function WriteXMLandSchemaEx(ByVal sPath As String, ByVal bFrontEnd As Boolean, ByVal nWriteTypes As Long, ByVal nFlagsOn As Long, ByVal nFlagsOff As Long) As Boolean Implements ISalGrid.WriteXMLandSchemaEx
        Dim bSuccess As Boolean = False
        Dim col As SalColumn
        Dim nLength As Integer
        Dim strFile As String
        Dim i As Integer
        Dim nRowNumber As Integer
        Try
            'nWriteTypes = 0 = Write XML File with Schema (XDR) file for data
            'nWriteTypes = 1 = Write XML File only
            If nWriteTypes = 0 OrElse nWriteTypes = 1 Then
                Dim strColTitle As String
                Dim strColFlags As String
                Dim strRowFlags As String
                'create the writer, write startdocument tag 
                If sPath.EndsWith(".xml") Then
                    strFile = sPath
                Else
                    strFile = sPath & ".xml"
                End If
                ' The file is written in ISO-8859-1. The Using block disposes the writer even when
                ' an exception jumps to the Catch below.
                Using writer As New XmlTextWriter(strFile, System.Text.Encoding.GetEncoding("ISO-8859-1"))

                writer.Formatting = Formatting.Indented
                writer.WriteStartDocument()
                '  Write Grid Name
                writer.WriteStartElement("TD_XML_Table")

                strColTitle = String.Empty
                strColFlags = String.Empty

                ' Column flags become attributes on the root element, named after the column title
                ' with spaces replaced by underscores. For example, a title "Order Date" gives
                ' Order_Date_ColFlags="COL_Editable".
                For Each col In m_SalColumnHandler
                    ' A MaxDataLength of zero or less is passed to GetColumnTitle as
                    ' Integer.MaxValue. The same conversion is repeated before every
                    ' GetColumnTitle call in this file.
                    If col.MaxDataLength <= 0 Then
                        nLength = Integer.MaxValue
                    Else
                        nLength = col.MaxDataLength
                    End If
                    col.GetColumnTitle(strColTitle, nLength)
                    strColTitle = strColTitle.Replace(" ", "_")
                    strColFlags = Me.GetColumnFlagNames(col)
                    writer.WriteAttributeString(strColTitle & "_ColFlags", strColFlags)
                Next col
                strRowFlags = String.Empty
                ' Rows are counted from DataTable.Rows, and the zero-based index i is what the
                ' flag checks and VisTblGetCell receive.
                Dim nRowCount As Integer = CInt(Me.DataTable.Rows.Count())
                For i = 0 To nRowCount - 1
                    ' A zero filter value disables that test. For example, nFlagsOn = 8 with
                    ' nFlagsOff = 0 writes only the rows for which RowHasFlags(i, 8) is true.
                    If (nFlagsOff = 0 OrElse Me.RowDoesNotHaveFlags(i, nFlagsOff)) AndAlso (nFlagsOn = 0 OrElse Me.RowHasFlags(i, nFlagsOn)) Then
                        ' rowNumber is one-based and counts only written rows, so it stays
                        ' consecutive under filtering. If only rows 0 and 2 pass, they are
                        ' numbered 1 and 2.
                        nRowNumber += 1
                        writer.WriteStartElement("row")
                        writer.WriteAttributeString("rowNumber", nRowNumber.ToString())
                        strRowFlags = Me.GetRowFlagNames(i)
                        writer.WriteAttributeString("rowFlags", strRowFlags)
                        For Each col In m_SalColumnHandler
                            If col.MaxDataLength <= 0 Then
                                nLength = Integer.MaxValue
                            Else
                                nLength = col.MaxDataLength
                            End If
                            col.GetColumnTitle(strColTitle, nLength)
                            strColTitle = strColTitle.Replace(" ", "_")
                            writer.WriteStartElement(strColTitle)
                            writer.WriteAttributeString("colID", col.ColumnIndex.ToString())
                            ' If VisTblGetCell returns Nothing, the column element is written with
                            ' no text.
                            writer.WriteString(Me.VisTblGetCell(i, col))
                            writer.WriteEndElement()
                        Next col
                        writer.WriteEndElement()
                    End If
                Next
                ' Close the table element and Write the EndDocument string
                writer.WriteEndElement()
                writer.WriteEndDocument()
                ' Close the XmlTextWriter
                writer.Close()
                End Using
                ' Success is set once the data file is closed. The Boolean returned by WriteSchema
                ' is not checked, so the result here reflects only the data file.
                bSuccess = True
                If nWriteTypes = 0 Then
                    ' The caller's original sPath is passed on, so WriteSchema derives the .xsd
                    ' name from the same base name.
                    WriteSchema(sPath)
                End If
            Else
                Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("SalChildGrid", "WriteXMLandSchemaEx", "Schema generation not currently implemented", System.Diagnostics.TraceLevel.Warning)
            End If
        Catch ex As System.Exception
            Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("SalChildGrid", "WriteXMLandSchemaEx", ex.Message, System.Diagnostics.TraceLevel.Error)
        End Try
        Return bSuccess
    End Function
    ''' <summary>
    ''' Writes an XDR schema (urn:schemas-microsoft-com:xml-data) describing the layout
    ''' WriteXMLandSchemaEx produces. It declares the root TD_XML_Table with one optional string
    ''' attribute per column, a row type with rowNumber and rowFlags, and one string element type
    ''' per column carrying colID. Any exception is swallowed without tracing, and the method then
    ''' returns False.
    ''' </summary>
    Private Function WriteSchema(ByVal sPath As String) As Boolean
        Dim bSuccess As Boolean
        Dim col As SalColumn
        Dim nLength As Integer
        Try
            Dim colTitle As String
            Dim colFlags As String
            Dim strFile As String
            'create the writer, write startdocument tag 
            If sPath.EndsWith(".xml") Then
                ' The last four characters are swapped for ".xsd": "out.xml" becomes "out.xsd",
                ' and "out" becomes "out.xsd".
                strFile = String.Concat(sPath.Substring(0, sPath.Length - 4), ".xsd")
            Else
                strFile = sPath & ".xsd"
            End If
            Using writer As New XmlTextWriter(strFile, System.Text.Encoding.GetEncoding("ISO-8859-1"))
            writer.Formatting = Formatting.Indented
            writer.WriteStartDocument()
            ' Write Schema declaration
            writer.WriteStartElement("Schema")
            writer.WriteAttributeString("name", "TD_XML_Table_Schema")
            writer.WriteAttributeString("xmlns", "urn:schemas-microsoft-com:xml-data")
            writer.WriteAttributeString("xmlns:dt", "urn:schemas-microsoft-com:datatypes")
            ' Write Grid Name
            writer.WriteStartElement("ElementType")
            writer.WriteAttributeString("name", "TD_XML_Table")
            writer.WriteAttributeString("content", "eltOnly")
            writer.WriteAttributeString("model", "closed")

            colTitle = String.Empty
            colFlags = String.Empty

            For Each col In m_SalColumnHandler
                If col.MaxDataLength <= 0 Then
                    nLength = Integer.MaxValue
                Else
                    nLength = col.MaxDataLength
                End If
                col.GetColumnTitle(colTitle, nLength)
                colTitle = colTitle.Replace(" ", "_")
                colFlags = Me.GetColumnFlagNames(col)
                writer.WriteStartElement("AttributeType")
                writer.WriteAttributeString("name", colTitle & "_ColFlags")
                writer.WriteAttributeString("dt:type", "string")
                writer.WriteAttributeString("required", "no")
                writer.WriteEndElement()
                writer.WriteStartElement("attribute")
                writer.WriteAttributeString("type", colTitle & "_ColFlags")
                writer.WriteEndElement()
            Next
            ' This closes the TD_XML_Table ElementType with an explicit end tag.
            writer.WriteFullEndElement()
            ' Write Row definition
            writer.WriteStartElement("ElementType")
            writer.WriteAttributeString("name", "row")
            writer.WriteAttributeString("content", "eltOnly")
            writer.WriteAttributeString("model", "closed")
            ' "seq" requires the child elements in declaration order, which matches the column
            ' order used by the data writer.
            writer.WriteAttributeString("order", "seq")
            writer.WriteStartElement("AttributeType")
            writer.WriteAttributeString("name", "rowNumber")
            writer.WriteAttributeString("dt:type", "int")
            writer.WriteEndElement()
            writer.WriteStartElement("description")
            ' The listed names match the spellings produced by GetRowFlagNames.
            writer.WriteString("rowFlags Attribute combine any row attributes ROW_Edited ROW_Hidden ROW_HideMarks ROW_MarkDeleted ROW_New ROW_Selected ROW_UnusedFlag1 ROW_UnusedFlag2")
            writer.WriteEndElement()
            writer.WriteStartElement("AttributeType")
            writer.WriteAttributeString("name", "rowFlags")
            writer.WriteAttributeString("dt:type", "string")
            writer.WriteAttributeString("required", "no")
            writer.WriteEndElement()
            writer.WriteStartElement("attribute")
            writer.WriteAttributeString("type", "rowNumber")
            writer.WriteEndElement()
            writer.WriteStartElement("attribute")
            writer.WriteAttributeString("type", "rowFlags")
            writer.WriteEndElement()

            ' Each row declares one element reference per column, enumerated in the same order the
            ' data writer uses. The colFlags computed in this loop is not written.
            For Each col In m_SalColumnHandler
                If col.MaxDataLength <= 0 Then
                    nLength = Integer.MaxValue
                Else
                    nLength = col.MaxDataLength
                End If
                col.GetColumnTitle(colTitle, nLength)
                colTitle = colTitle.Replace(" ", "_")
                colFlags = Me.GetColumnFlagNames(col)
                writer.WriteStartElement("element")
                writer.WriteAttributeString("type", colTitle)
                writer.WriteEndElement()
            Next

            ' This closes the row ElementType. colID is then declared once at schema level and
            ' shared by every column element type.
            writer.WriteEndElement()
            ' Write column definitions
            writer.WriteStartElement("AttributeType")
            writer.WriteAttributeString("name", "colID")
            writer.WriteAttributeString("dt:type", "int")
            writer.WriteEndElement()

            ' Every column element type is declared as a string, whatever the column's data type,
            ' because the data file stores cell text only.
            For Each col In m_SalColumnHandler
                If col.MaxDataLength <= 0 Then
                    nLength = Integer.MaxValue
                Else
                    nLength = col.MaxDataLength
                End If
                col.GetColumnTitle(colTitle, nLength)
                colTitle = colTitle.Replace(" ", "_")
                colFlags = Me.GetColumnFlagNames(col)
                writer.WriteStartElement("ElementType")
                writer.WriteAttributeString("name", colTitle)
                writer.WriteAttributeString("dt:type", "string")
                writer.WriteStartElement("attribute")
                writer.WriteAttributeString("type", "colID")
                writer.WriteEndElement()
                writer.WriteEndElement()
            Next

            ' This closes the Schema root element.
            writer.WriteEndElement()
            writer.Close()
            End Using
            bSuccess = True
        Catch ex As System.Exception
        End Try
        Return bSuccess

    End Function
    ''' <summary>
    ''' Writes a separate layout: a TeamDeveloperGrid61 root (Version 1) holding a TDGrid element,
    ''' with one GridColumn header per included column followed by GridRow/GridCell data.
    ''' bVisibleOnly filters columns only, never rows. The result is returned through the function
    ''' name and is False after a traced exception.
    ''' </summary>
    Private Function ExportAsXML(ByVal sPath As String, ByVal bVisibleOnly As Boolean) As Boolean
        Dim col As SalColumn
        Dim bSuccess As Boolean
        Dim strFile As String
        Dim nRowCount As Integer = CInt(Me.DataTable.Rows.Count())
        Try
            Dim i As Integer
            If sPath.EndsWith(".xml") Then
                strFile = sPath
            Else
                strFile = sPath & ".xml"
            End If

            Using writer As New XmlTextWriter(strFile, System.Text.Encoding.GetEncoding("ISO-8859-1"))
            writer.Formatting = Formatting.Indented
            writer.WriteStartDocument()

            writer.WriteStartElement("TeamDeveloperGrid61")
            writer.WriteAttributeString("Version", "1")

            ' Create the column header group.
            writer.WriteStartElement("TDGrid")

            ' Create the column header elements for the visible columns.
            For Each col In m_SalColumnHandler
                If bVisibleOnly = False OrElse col.Visible = True Then
                    writer.WriteStartElement("GridColumn")
                    ' The ColID is ColumnIndex offset by 32768 - 1. For example, ColumnIndex 1
                    ' writes "32768" and ColumnIndex 0 writes "32767".
                    writer.WriteAttributeString("ColID", (32768 + col.ColumnIndex - 1).ToString())
                    ' Here the title is written as element text, so spaces are kept rather than
                    ' replaced with underscores.
                    writer.WriteString(col.Title)
                    writer.WriteEndElement()
                End If
            Next col

            ' Create the data rows for the visible columns.
            For i = 0 To nRowCount - 1
                ' Cells use the same visibility test as the headers, so each GridCell lines up
                ' with its GridColumn.
                writer.WriteStartElement("GridRow")
                For Each col In m_SalColumnHandler
                    If bVisibleOnly = False OrElse col.Visible = True Then
                        writer.WriteStartElement("GridCell")
                        writer.WriteString(VisTblGetCell(i, col))
                        writer.WriteEndElement()
                    End If
                Next
                writer.WriteEndElement()
            Next
            ' The first call closes TDGrid and the second closes the TeamDeveloperGrid61 root.
            writer.WriteEndElement()
            writer.WriteEndElement()
            writer.WriteEndDocument()
            writer.Close()
            End Using
            ExportAsXML = True
        Catch ex As System.Exception
            Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("SalChildGrid", "ExportAsXML", ex.Message, System.Diagnostics.TraceLevel.Error)
            ExportAsXML = False
        End Try

    End Function

    ''' <summary>
    ''' Builds a space-separated list of column flag names by appending " name" for each match and
    ''' then dropping the first character. COL_Invisible comes from Visible. The remaining names
    ''' come from QueryColumnFlags bits 2, 4, 256, 128 and 4096 when the query succeeds. When the
    ''' query fails, only the editable rule based on IsFrozen applies.
    ''' </summary>
    Private Function GetColumnFlagNames(ByVal col As SalColumn) As String
        Dim colFlags As String = String.Empty
        Dim intColFlags As Long
        Dim bRtn As Boolean

        Try

            If Not col.Visible Then
                colFlags = colFlags & " " & "COL_Invisible"
            End If
            bRtn = col.QueryColumnFlags(intColFlags)
            If bRtn Then
                ' Try to resolve the enumerated values into constants
                If Not ((intColFlags And 2) <> 2 AndAlso col.m_MySalColumn.IsFrozen) Then
                    colFlags = colFlags & " " & "COL_Editable"
                End If
                If ((intColFlags And 4) = 4) Then
                    colFlags = colFlags & " " & "COL_Selected"
                End If
                If ((intColFlags And 256) = 256) Then
                    colFlags = colFlags & " " & "COL_CenterJustify"
                End If
                If ((intColFlags And 128) = 128) Then
                    colFlags = colFlags & " " & "COL_RightJustify"
                End If
                If ((intColFlags And 4096) = 4096) Then
                    colFlags = colFlags & " " & "COL_IndicateOverflow"
                End If
                ' Drops the leading separator, so " COL_Invisible COL_Editable" becomes
                ' "COL_Invisible COL_Editable". The check avoids calling Substring on an empty
                ' string.
                If colFlags <> String.Empty Then colFlags = colFlags.Substring(1)
            Else
                If Not col.m_MySalColumn.IsFrozen Then
                    colFlags = colFlags & " " & "COL_Editable"
                End If
                If colFlags <> String.Empty Then colFlags = colFlags.Substring(1)
            End If
        Catch ex As System.Exception
            Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("SalChildGrid", "GetColumnFlagNames", ex.Message, System.Diagnostics.TraceLevel.Error)
        End Try
        Return colFlags
    End Function

    ''' <summary>
    ''' Tests eight row flags through QueryRowFlags in a fixed order and joins the matching names
    ''' with spaces. Only the first two user flags are named here, although VisTblSetRowPicture maps
    ''' pictures for five. On an exception, the names gathered so far are returned after tracing.
    ''' </summary>
    Private Function GetRowFlagNames(ByVal row As Long) As String
        Dim rowFlags As String = String.Empty
        Try
            If QueryRowFlags(row, ROW_EDITED) Then
                rowFlags = rowFlags & " " & "ROW_Edited"
            End If
            If QueryRowFlags(row, ROW_NEW) Then
                rowFlags = rowFlags & " " & "ROW_New"
            End If
            If QueryRowFlags(row, ROW_MARKDELETED) Then
                rowFlags = rowFlags & " " & "ROW_MarkDeleted"
            End If
            If QueryRowFlags(row, ROW_SELECTED) Then
                rowFlags = rowFlags & " " & "ROW_Selected"
            End If
            If QueryRowFlags(row, ROW_HIDDEN) Then
                rowFlags = rowFlags & " " & "ROW_Hidden"
            End If
            If QueryRowFlags(row, ROW_HIDEMARKS) Then
                rowFlags = rowFlags & " " & "ROW_HideMarks"
            End If
            If QueryRowFlags(row, ROW_UNUSED_FLAG1) Then
                rowFlags = rowFlags & " " & "ROW_UnusedFlag1"
            End If
            If QueryRowFlags(row, ROW_UNUSED_FLAG2) Then
                rowFlags = rowFlags & " " & "ROW_UnusedFlag2"
            End If
            ' Removes the leading space left by the first appended name. An empty result stays
            ' empty.
            If rowFlags <> String.Empty Then rowFlags = rowFlags.Substring(1)
        Catch ex As System.Exception
            Elmerio.TD.Runtime.SalSystem.SalTrace.WriteLine("SalChildGrid", "GetRowFlagNames", ex.Message, System.Diagnostics.TraceLevel.Error)
        End Try
        Return rowFlags
    End Function

End Class
End Namespace
#End If
