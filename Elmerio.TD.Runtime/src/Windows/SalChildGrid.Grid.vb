Imports Elmerio.TD.Runtime.SalSystem

Namespace Windows
Partial Public Class SalChildGrid

    ''' <summary>
    ''' The values of one row for the given columns, in their order.
    ''' </summary>
    Public Function RowOfGridToObjectArray(ByVal rowNum As Integer, ByVal columnList() As SalColumn) As Object() Implements ISalGrid.RowOfGridToObjectArray
        Dim values(columnList.Length - 1) As Object
        Dim row As System.Data.DataRowView = Me.DataTable.DefaultView(rowNum)
        For i As Integer = 0 To columnList.Length - 1
            values(i) = row(columnList(i).m_MySalColumn.BindingPath)
        Next
        Return values
    End Function

    ''' <summary>
    ''' A colour of a cell: P_Column_Color (73) is its text colour, 74 its background. A cell
    ''' without a colour of its own has its column's; Color.Empty when neither is set.
    ''' </summary>
    Public Function GetCellProperty(ByVal prop As Long, ByVal row As Integer, ByVal columnId As String) As Object
        Dim col As Integer = ColumnIndexOf(columnId)
        Dim cellFore, cellBack, colFore, colBack As System.Drawing.Color
        GetCellColor(row, col, cellFore, cellBack)
        GetColumnColor(col, colFore, colBack)
        If prop = SalCellProperty.P_Column_Color Then
            Return If(cellFore.IsEmpty, colFore, cellFore)
        End If
        Return If(cellBack.IsEmpty, colBack, cellBack)
    End Function

    ''' <summary>
    ''' Sets a colour (see GetCellProperty) of the whole column when scope is I_OK, else of the one
    ''' cell; the other colour is kept.
    ''' </summary>
    Public Overloads Sub SetCellProperty(ByVal scope As Long, ByVal prop As Long, ByVal row As Integer, ByVal columnId As String, ByVal value As Object)
        Dim col As Integer = ColumnIndexOf(columnId)
        Dim fore, back As System.Drawing.Color
        If scope = SalReturnStatus.I_OK Then
            GetColumnColor(col, fore, back)
        Else
            GetCellColor(row, col, fore, back)
        End If
        If prop = SalCellProperty.P_Column_Color Then
            fore = CType(value, System.Drawing.Color)
        Else
            back = CType(value, System.Drawing.Color)
        End If
        If scope = SalReturnStatus.I_OK Then
            SetColumnColor(col, fore, back)
        Else
            SetCellColor(row, col, fore, back)
        End If
    End Sub

    Private Function ColumnIndexOf(ByVal columnId As String) As Integer
        For i As Integer = 0 To Columns.Count - 1
            Dim column As Common.IDataGridColumn = TryCast(Columns(i), Common.IDataGridColumn)
            If column IsNot Nothing AndAlso column.ColumnId = columnId Then Return i
        Next
        Return -1
    End Function

    ''' <summary>
    ''' The cell element shown for the row and column, or Nothing while the row is not shown.
    ''' </summary>
    Public Function GetCell(ByVal row As Integer, ByVal col As Integer) As Telerik.Windows.Controls.GridView.GridViewCell
        Dim rowElement As UIElement = GetRow(row)
        If rowElement Is Nothing OrElse col < 0 OrElse col >= Columns.Count Then Return Nothing
        For Each cell As Telerik.Windows.Controls.GridView.GridViewCell In Wpf.Emulation.Utils.FindVisualChildren(Of Telerik.Windows.Controls.GridView.GridViewCell)(rowElement)
            If cell.Column Is Columns(col) Then Return cell
        Next
        Return Nothing
    End Function

    Public Sub Hide()
        Visibility = Visibility.Collapsed
    End Sub

    ''' <summary>
    ''' Shows the visible columns and the rows of the grid as a document in a window, from which
    ''' it can be printed.
    ''' </summary>
    Public Sub Preview()
        Dim table As New System.Windows.Documents.Table()
        Dim group As New System.Windows.Documents.TableRowGroup()
        Dim visibleColumns As New List(Of Integer)
        For col As Integer = 0 To Columns.Count - 1
            If Columns(col).IsVisible Then visibleColumns.Add(col)
        Next
        Dim header As New System.Windows.Documents.TableRow()
        For Each col As Integer In visibleColumns
            header.Cells.Add(New System.Windows.Documents.TableCell(New System.Windows.Documents.Paragraph(New System.Windows.Documents.Bold(New System.Windows.Documents.Run(CStr(Columns(col).Header))))))
        Next
        group.Rows.Add(header)
        For row As Integer = 0 To RowCount - 1
            Dim tableRow As New System.Windows.Documents.TableRow()
            For Each col As Integer In visibleColumns
                Dim value As Object = GetCellValue(col, row)
                tableRow.Cells.Add(New System.Windows.Documents.TableCell(New System.Windows.Documents.Paragraph(New System.Windows.Documents.Run(If(value Is Nothing, "", value.ToString())))))
            Next
            group.Rows.Add(tableRow)
        Next
        table.RowGroups.Add(group)
        Dim window As New System.Windows.Window()
        window.Title = Me.Text
        window.Content = New System.Windows.Controls.FlowDocumentReader() With {.Document = New System.Windows.Documents.FlowDocument(table)}
        window.Owner = System.Windows.Window.GetWindow(Me)
        window.ShowDialog()
    End Sub

    ''' <summary>
    ''' Writes the rows of the grid to the file in the format (SalWindows.Format_XML as the grid
    ''' XML of ExportAsXML, Format_CSV and Format_TEXT as comma- and tab-separated lines, Format_EXCEL
    ''' as an XML spreadsheet), every column.
    ''' </summary>
    Public Function Export(ByVal filename As String, ByVal format As Long) As Boolean Implements ISalGrid.Export
        Return ExportEx(filename, format, False, 0)
    End Function

    Public Function ExportEx(ByVal filename As String, ByVal format As Long, ByVal visibleOnly As Boolean, ByVal reserved As Long) As Boolean Implements ISalGrid.ExportEx
        If format = SalWindows.Format_XML Then Return ExportAsXML(filename, visibleOnly)
        If format <> SalWindows.Format_CSV AndAlso format <> SalWindows.Format_TEXT AndAlso format <> SalWindows.Format_EXCEL Then Return False
        Try
            Dim columns As SalColumn() = m_SalColumnHandler.Where(Function(c) c IsNot Nothing AndAlso (Not visibleOnly OrElse c.Visible)).ToArray()
            Dim table As New List(Of String()) From {columns.Select(Function(c) If(c.Title, "")).ToArray()}
            For row As Integer = 0 To Me.DataTable.Rows.Count - 1
                Dim r As Integer = row
                table.Add(columns.Select(Function(c) If(VisTblGetCell(r, c), "")).ToArray())
            Next
            If format = SalWindows.Format_EXCEL Then
                Using writer As Xml.XmlWriter = Xml.XmlWriter.Create(filename, New Xml.XmlWriterSettings() With {.Indent = True})
                    writer.WriteStartElement("Workbook", SpreadsheetNs)
                    writer.WriteStartElement("Worksheet", SpreadsheetNs)
                    writer.WriteAttributeString("ss", "Name", SpreadsheetNs, If(String.IsNullOrEmpty(Me.Name), "Sheet1", Me.Name))
                    writer.WriteStartElement("Table", SpreadsheetNs)
                    For Each values As String() In table
                        writer.WriteStartElement("Row", SpreadsheetNs)
                        For Each value As String In values
                            writer.WriteStartElement("Cell", SpreadsheetNs)
                            writer.WriteStartElement("Data", SpreadsheetNs)
                            writer.WriteAttributeString("ss", "Type", SpreadsheetNs, "String")
                            writer.WriteString(value)
                            writer.WriteEndElement()
                            writer.WriteEndElement()
                        Next
                        writer.WriteEndElement()
                    Next
                    writer.WriteEndElement()
                    writer.WriteEndElement()
                    writer.WriteEndElement()
                End Using
            Else
                Dim separator As String = If(format = SalWindows.Format_CSV, ",", vbTab)
                IO.File.WriteAllLines(filename, table.Select(Function(values) String.Join(separator, values.Select(Function(v) If(v.IndexOfAny((separator & """" & vbCr & vbLf).ToCharArray()) < 0, v, """" & v.Replace("""", """""") & """")))))
            End If
            Return True
        Catch ex As Exception
            SalTrace.WriteLine("SalChildGrid", "ExportEx", "Exception occured: " & ex.Message, TraceLevel.Error)
            Return False
        End Try
    End Function

    Private Const SpreadsheetNs As String = "urn:schemas-microsoft-com:office:spreadsheet"

    ''' <summary>
    ''' Appends the rows of a file written by Export in the same format: each value goes to the
    ''' column its header names (the ColID of a grid XML GridColumn, else the column title).
    ''' Columns the grid does not have are skipped.
    ''' </summary>
    Public Function Import(ByVal filename As String, ByVal format As Long) As Boolean Implements ISalGrid.Import
        Try
            Dim targets As New List(Of SalColumn)
            Dim rows As New List(Of String())
            If format = SalWindows.Format_XML Then
                Dim doc As New System.Xml.XmlDocument()
                doc.Load(filename)
                For Each header As System.Xml.XmlElement In doc.SelectNodes("/TeamDeveloperGrid61/TDGrid/GridColumn")
                    Dim index As Integer = CInt(header.GetAttribute("ColID")) - 32768 + 1
                    targets.Add(m_SalColumnHandler.FirstOrDefault(Function(c) c IsNot Nothing AndAlso c.ColumnIndex = index))
                Next
                For Each gridRow As System.Xml.XmlElement In doc.SelectNodes("/TeamDeveloperGrid61/TDGrid/GridRow")
                    rows.Add(gridRow.SelectNodes("GridCell").Cast(Of System.Xml.XmlNode)().Select(Function(n) n.InnerText).ToArray())
                Next
            Else
                If format = SalWindows.Format_EXCEL Then
                    Dim doc As XDocument = XDocument.Load(filename)
                    Dim ss As XNamespace = SpreadsheetNs
                    rows.AddRange(doc.Descendants(ss + "Row").Select(Function(r) r.Elements(ss + "Cell").Select(Function(c) CStr(c.Element(ss + "Data"))).ToArray()))
                ElseIf format = SalWindows.Format_CSV OrElse format = SalWindows.Format_TEXT Then
                    Using parser As New Microsoft.VisualBasic.FileIO.TextFieldParser(filename)
                        parser.SetDelimiters(If(format = SalWindows.Format_CSV, ",", vbTab))
                        parser.HasFieldsEnclosedInQuotes = True
                        While Not parser.EndOfData
                            rows.Add(parser.ReadFields())
                        End While
                    End Using
                Else
                    Return False
                End If
                If rows.Count = 0 Then Return True
                For Each title As String In rows(0)
                    targets.Add(m_SalColumnHandler.FirstOrDefault(Function(c) c IsNot Nothing AndAlso c.Title = title))
                Next
                rows.RemoveAt(0)
            End If
            For Each values As String() In rows
                Dim row As Long = InsertRow(New SalLong(2147483632L))
                SetContext(row)
                For i As Integer = 0 To Math.Min(values.Length, targets.Count) - 1
                    If targets(i) IsNot Nothing Then targets(i).Text = values(i)
                Next
            Next
            Return True
        Catch ex As Exception
            SalTrace.WriteLine("SalChildGrid", "Import", "Exception occured: " & ex.Message, TraceLevel.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds a column for each column of the first table the schema file (XSD or XDR) defines:
    ''' numbers as number columns, dates as date columns, the rest as strings.
    ''' </summary>
    Public Function SetFromXMLSchema(ByVal file As String) As Boolean Implements ISalGrid.SetFromXMLSchema
        Try
            Dim ds As New System.Data.DataSet()
            ds.ReadXmlSchema(file)
            If ds.Tables.Count = 0 Then Return False
            For Each dataColumn As System.Data.DataColumn In ds.Tables(0).Columns
                If dataColumn.ColumnMapping = System.Data.MappingType.Hidden Then Continue For
                Dim dataType As Long = 5
                If dataColumn.DataType Is GetType(DateTime) Then
                    dataType = 2
                ElseIf dataColumn.DataType.IsPrimitive OrElse dataColumn.DataType Is GetType(Decimal) Then
                    dataType = 3
                End If
                CreateColumnEx(Columns.Count, 1, dataColumn.ColumnName, dataColumn.MaxLength, dataType)
            Next
            Return True
        Catch ex As Exception
            SalTrace.WriteLine("SalChildGrid", "SetFromXMLSchema", "Exception occured: " & ex.Message, TraceLevel.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Shows the picture file in the cell of the column and row; an empty name removes it.
    ''' </summary>
    Public Function SetCellPicture(ByVal gridArea As Integer, ByVal column As SalColumn, ByVal rowNum As Long, ByVal propType As Integer, ByVal image As String) As Boolean Implements ISalGrid.SetCellPicture
        Try
            Dim picture As System.Windows.Media.ImageSource = Nothing
            If Not String.IsNullOrEmpty(image) Then
                picture = New System.Windows.Media.Imaging.BitmapImage(New Uri(IO.Path.GetFullPath(image)))
            End If
            MyBase.SetCellPicture(CInt(rowNum), Columns.IndexOf(CType(column.m_MySalColumn, Telerik.Windows.Controls.GridViewColumn)), picture)
            Return True
        Catch ex As Exception
            SalTrace.WriteLine("SalChildGrid", "SetCellPicture", "Exception occured: " & ex.Message, TraceLevel.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sets a colour property (see GetCellProperty) of the cell from a Sal colour; a negative row
    ''' sets it for the whole column. Other properties are not kept and give False.
    ''' </summary>
    Public Function SetCellProp(ByVal gridArea As Long, ByVal column As SalColumn, ByVal row As Long, ByVal propType As Long, ByVal dwPropValue As Long) As Boolean Implements ISalGrid.SetCellProp
        If column Is Nothing OrElse (propType <> SalCellProperty.P_Column_Color AndAlso propType <> 74) Then Return False
        SetCellProperty(If(row < 0, SalReturnStatus.I_OK, 2), propType, CInt(row), column.ColumnId, SalWindows.SalColorToDotNetColor(dwPropValue, 0))
        Return True
    End Function

    Public Function GetCellProp(ByVal gridArea As Long, ByVal column As SalColumn, ByVal row As Long, ByVal propType As Long, ByRef dwPropValue As Long) As Boolean Implements ISalGrid.GetCellProp
        If column Is Nothing OrElse (propType <> SalCellProperty.P_Column_Color AndAlso propType <> 74) Then Return False
        dwPropValue = SalWindows.DotNetColorToSalColor(CType(GetCellProperty(propType, CInt(Math.Max(row, 0)), column.ColumnId), System.Drawing.Color), 0)
        Return True
    End Function

    ''' <summary>
    ''' The grid draws one kind of cell per column, so a cell's type is its column's: the type of
    ''' the column window given as the cell is set.
    ''' </summary>
    Public Function SetCellType(ByVal row As Long, ByVal col As Long, ByVal cell As ISalWindow, ByVal cellTypeId As Long) As Boolean Implements ISalGrid.SetCellType
        Return SetColumnType(cellTypeId, cell)
    End Function

    Public Function GetCellType(ByVal row As Long, ByRef cellTypeId As Long, ByVal cell As ISalWindow, ByVal cellTypeLevel As Long) As Boolean Implements ISalGrid.GetCellType
        Return GetColumnType(cellTypeId, cell)
    End Function

    ''' <summary>
    ''' Makes the column a text (1), check box (2), drop-down list (3) or popup edit (4) column, the
    ''' types QueryColumnCellType reports.
    ''' </summary>
    Public Function SetColumnType(ByVal col As Long, ByVal column As ISalWindow) As Boolean Implements ISalGrid.SetColumnType
        Dim salColumn As SalColumn = TryCast(column, SalColumn)
        If salColumn Is Nothing Then Return False
        Select Case col
            Case Common.CellType.Text
                salColumn.DefineTextColumn()
            Case Common.CellType.CheckBox
                salColumn.DefineCheckBoxColumn(0, salColumn.CheckBoxValue, salColumn.UnCheckBoxValue)
            Case Common.CellType.DropDown
                salColumn.DefineDropDownListColumn(0, 0)
            Case Common.CellType.PopupEdit
                salColumn.DefinePopupEditColumn(0, 0)
            Case Else
                Return False
        End Select
        salColumn.CellType = CType(col, Common.CellType)
        Return True
    End Function

    Public Function GetColumnType(ByRef colType As Long, ByVal column As ISalWindow) As Boolean Implements ISalGrid.GetColumnType
        Dim salColumn As SalColumn = TryCast(column, SalColumn)
        If salColumn Is Nothing Then Return False
        Return salColumn.QueryColumnCellType(colType)
    End Function

End Class
End Namespace
