Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Wpf.Emulation

Namespace Windows

    Partial Public Class SalColumn


        ''' -----------------------------------------------------------------------------
        ''' Function:	GetColumnTitle
        ''' 
        ''' <summary>
        ''' Gets the title of the current column.
        ''' TM6.1F
        ''' </summary>
        ''' <param name="strTitle">The column title on return.</param>
        ''' <param name="lngMaxLength">The maximum length of the new column title.</param>
        ''' <returns>
        ''' The actual length of the new column title.
        ''' </returns>
        ''' <remarks>
        ''' Gets the title of the current column. The title of the current column must not be 
        ''' longer than lngMaxLength. If lngMaxLength is 0 (zero) the function returns 0 (zero).
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Public Function GetColumnTitle(ByRef strTitle As String, ByVal lngMaxLength As Long) _
                                       As Long


            ' strTitle is left untouched in this case, so the caller keeps whatever value it
            ' passed in.
            If lngMaxLength = 0 Then Return 0

            strTitle = m_MySalColumn.HeaderText

            ' Strings.Left runs only when the title is longer than lngMaxLength, so lngMaxLength
            ' is below Int32.MaxValue there and CInt cannot overflow. For example, a 13-character
            ' title with lngMaxLength 8 keeps the first 8 characters and returns 8. A negative
            ' lngMaxLength also lands here, and Strings.Left throws for a negative length.
            If Len(strTitle) > lngMaxLength Then
                Dim leftPart As String = Strings.Left(strTitle, CInt(lngMaxLength))
                strTitle = leftPart
                Return lngMaxLength
            Else
                ' Len of Nothing is 0, so a column without header text returns 0.
                Return Len(strTitle)
            End If


        End Function


        ''' -----------------------------------------------------------------------------
        ''' Function:	Hide
        ''' 
        ''' <summary>
        ''' Hides a column.
        ''' TM6.1A
        ''' </summary>
        ''' <returns>
        ''' True if the function completed successfully.
        ''' </returns>
        ''' <remarks>
        ''' Hides the current column.
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Public Function Hide() As Boolean


            ' Hide the column
            m_MySalColumn.IsVisible = False

            Return True

        End Function


        ''' -----------------------------------------------------------------------------
        ''' Function:	QueryColumnFlags
        ''' 
        ''' <summary>
        ''' Queries certain attributes of a column.
        ''' TM6.1A
        ''' </summary>
        ''' <param name="colFlags">The flags.</param>
        ''' <returns>
        ''' For center (256) or right (128) justification: true if the column has that
        ''' justification. For read-only (2): true if the column is editable. For 4096:
        ''' always true. Otherwise false.
        ''' </returns>
        ''' <remarks>
        ''' This function queries display and interactive characteristics of the column.
        ''' The flags are checked in the order center, read-only, right, 4096; the first
        ''' flag present in colFlags decides the result.
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Public Function QueryColumnFlags(ByVal colFlags As Long) As Boolean


            ' Center
            If (colFlags And 256) <> 0 Then
                ' Only the first matching bit is evaluated, in the order center, read-only, right,
                ' 4096. A query for 256 Or 128 therefore reports only whether the column is
                ' centered.
                Return Justify = Justification.Center

            ElseIf ((colFlags And 2) <> 0) Then
                ' The read-only bit answers True when the column is editable. This matches
                ' SetColumnFlags, where setting bit 2 clears IsReadOnly.
                Return Not m_MySalColumn.IsReadOnly

            ElseIf (colFlags And 128) <> 0 Then
                Return Justify = Justification.Far

            ElseIf (colFlags And 4096) <> 0 Then
                ' This branch is reached only when none of 256, 2 or 128 is present. A value with
                ' no known bit falls through to the default False.
                Return True

            End If

        End Function


        ''' -----------------------------------------------------------------------------
        ''' Function:	QueryColumnID
        ''' 
        ''' <summary>
        ''' Gets identifying number for the column.
        ''' TM6.1D
        ''' </summary>
        ''' <returns>
        ''' Returns the column index if it is greater than 0 (zero), otherwise -1.
        ''' </returns>
        ''' -----------------------------------------------------------------------------
        Public Function QueryColumnID() As Long

            Dim colIdx = ColumnIndex
            ' Index 0 is reported as -1 just like a negative index, so valid IDs start at 1.
            If colIdx > 0 Then
                Return ColumnIndex
            End If

            Return -1

        End Function


        ''' -----------------------------------------------------------------------------
        ''' Function:	QueryColumnCellType
        ''' 
        ''' <summary>
        ''' Queries the current column's cell type.
        ''' TM6.1D
        ''' </summary>
        ''' <param name="nType">Column type on return.</param>
        ''' <returns>
        ''' True if the function completed successfully, otherwise false. 
        ''' </returns>
        ''' <remarks>
        ''' QueryColumnCellType gets the column cell type in nType:
        ''' <list type="table">
        ''' <listheader><term>Value</term><description>Description</description></listheader>
        ''' <item><term>1</term><description>Text column.</description></item>
        ''' <item><term>2</term><description>Check box column.</description></item>
        ''' <item><term>3</term><description>Drop-down column.</description></item>
        ''' <item><term>4</term><description>Popup edit (lookup) column.</description></item>
        ''' </list>
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Public Function QueryColumnCellType(ByRef nType As Long) As Boolean

            ' Any column that is none of the three listed types is reported as text (1), so this
            ' always returns True.
            If TypeOf m_MySalColumn Is DataGrid.DropDownColumn Then
                nType = 3
            ElseIf TypeOf m_MySalColumn Is DataGrid.CheckBoxColumn Then
                nType = 2
            ElseIf TypeOf m_MySalColumn Is DataGrid.PopupEditColumn Then
                nType = 4
            Else
                nType = 1
            End If

            Return True

        End Function


        ''' -----------------------------------------------------------------------------
        ''' Function:	QueryColumnPos
        ''' 
        ''' <summary>
        ''' Queries the position of a column within a table or list.
        ''' TM6.1P
        ''' </summary>
        ''' <returns>
        ''' Returns the display index of the column.
        ''' </returns>
        ''' -----------------------------------------------------------------------------
        Public Function QueryColumnPos() As Long
            ' CType throws InvalidCastException if the column is not a Telerik GridViewColumn.
            Dim co = CType(m_MySalColumn, Telerik.Windows.Controls.GridViewColumn)
            QueryColumnPos = co.DisplayIndex
        End Function


        ''' -----------------------------------------------------------------------------
        ''' Function:	QueryColumnWidth
        ''' 
        ''' <summary>
        ''' Gets the width of the current column.
        ''' TM6.1Q
        ''' </summary>
        ''' <param name="dblWidth">Column width in form units, on return.</param>
        ''' <returns>True if the function completed successfully.</returns>
        ''' <remarks>
        ''' Gets the width of the current column.
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Public Function QueryColumnWidth(ByRef dblWidth As SalDecimal) As Boolean

            ' CLng rounds the pixel width to a whole number before conversion, and the form-unit
            ' result is rounded to 3 decimals.
            dblWidth.Value = Math.Round(SalWindows.PixelsToFormUnits(CLng(m_MySalColumn.ColumnWidth), False, m_MySalGrid.FindForm()), 3)

            Return True
        End Function


        ''' -----------------------------------------------------------------------------
        ''' Function:	QueryFieldEdit
        ''' 
        ''' <returns>
        ''' Always false.
        ''' </returns>
        ''' -----------------------------------------------------------------------------
        Public Function QueryFieldEdit() As Boolean

        End Function


        ''' -----------------------------------------------------------------------------
        ''' Function:	SetCellTextColor
        ''' 
        ''' <summary>
        ''' Set the cell text color.
        ''' TM6.1X
        ''' </summary>
        ''' <param name="intColor">The color.</param>
        ''' <returns>True if the function completed successfully.</returns>
        ''' <remarks>
        ''' Sets the text color of the current cell. 
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Public Function SetCellTextColor(intColor As Long, blnDiscardable As Boolean) As Boolean
            Dim color As System.Drawing.Color

            color = SalWindows.SalColorToDotNetColor(intColor, 0)

            ' A color is applied only while a current row exists within 0 to RowCount - 1. With no
            ' current row the call returns False and nothing changes.
            If m_MySalGrid.CurrentRowNum >= 0 AndAlso m_MySalGrid.CurrentRowNum < m_MySalGrid.RowCount Then
                m_MySalGrid.SetCellProperty(2, 73, m_MySalGrid.CurrentRowNum, ColumnId, color)
                Return True
            End If

            Return False
        End Function

        ''' -----------------------------------------------------------------------------
        ''' Function:	SetColumnFlags
        ''' 
        ''' <summary>
        ''' Sets or clear attributes for the specified column.
        ''' TM6.1X
        ''' </summary>
        ''' <param name="intFlags">The new column attributes.</param>
        ''' <param name="bSet">Handling of intFlags.</param>
        ''' <returns>True if the function completed successfully.</returns>
        ''' <remarks>
        ''' Sets or clears attributes for the specified column.
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Public Function SetColumnFlags(ByVal intFlags As Long, ByVal bSet As Boolean) As Boolean
            Dim blnSetFlags As Boolean

            ' Setting this bit makes the column editable, and clearing it makes the column
            ' read-only.
            If (intFlags And 2) <> 0 Then
                If bSet Then
                    m_MySalColumn.IsReadOnly = False
                Else
                    m_MySalColumn.IsReadOnly = True
                End If
                blnSetFlags = True
            End If

            ' Setting 256 and 128 together leaves Far, because the 128 block runs later. Clearing
            ' either bit resets Justify to Near, so clearing 256 on a right-justified column also
            ' drops the right justification.
            If (intFlags And 256) <> 0 Then
                If bSet Then
                    Justify = Justification.Center
                Else
                    Justify = Justification.Near
                End If
                blnSetFlags = True
            End If

            If (intFlags And 128) <> 0 Then
                If bSet Then
                    Justify = Justification.Far
                Else
                    Justify = Justification.Near
                End If
                blnSetFlags = True

            End If

            ' This bit moves the column into or out of the grid's grouping.
            If (intFlags And 33554432) <> 0 Then

                If (bSet) Then
                    m_MySalGrid.AddGroupedColumn(m_MySalColumn)
                Else
                    m_MySalGrid.RemoveGroupedColumn(m_MySalColumn)
                End If
                blnSetFlags = True

            End If

            If (intFlags And 67108864) <> 0 Then
                If (bSet) Then
                    CType(m_MySalColumn, Telerik.Windows.Controls.GridViewColumn).IsSortable = True
                Else
                    CType(m_MySalColumn, Telerik.Windows.Controls.GridViewColumn).IsSortable = False
                End If
                blnSetFlags = True

            End If

            If (intFlags And 8388608) <> 0 Then

                If (bSet) Then
                    WordWrap = True
                Else
                    WordWrap = False
                End If
                blnSetFlags = True

            End If

            ' The grid is rebound on every call, even when intFlags holds no recognized bit, so
            ' each call pays for a rebind.
            m_MySalGrid.Rebind()

            ' Bit 4096 reports success after the rebind whether or not any other bit changed
            ' anything.
            If (intFlags And 4096) <> 0 Then Return True

            ' This is False when none of the handled bits (2, 128, 256, 4096, 8388608, 33554432,
            ' 67108864) is present.
            Return blnSetFlags

        End Function


        ''' -----------------------------------------------------------------------------
        ''' Function:	SetColumnPos
        ''' 
        ''' <summary>
        ''' Specify and change a column position.
        ''' TM6.1X
        ''' </summary>
        ''' <param name="intPos">The new position.</param>
        ''' <returns>True if the function completed successfully.</returns>
        ''' <remarks>
        ''' Sets the display index of the column. Returns False if intPos is less than 1
        ''' or greater than the number of grid columns minus one.
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Public Function SetColumnPos(ByVal intPos As Long) As Boolean

            ' Position 0 is never accepted. With 5 grid columns, only 1 to 4 pass, so the range
            ' check also keeps CInt within Int32.
            If (intPos < 1) OrElse (intPos > m_MySalGrid.Columns.Count - 1) Then Return False

            Dim co = CType(m_MySalColumn, Telerik.Windows.Controls.GridViewColumn)
            co.DisplayIndex = CInt(intPos)
            Return True

        End Function


        ''' -----------------------------------------------------------------------------
        ''' Function:	SetColumnTitle
        ''' 
        ''' <summary>
        ''' Sets a new title for the current column.
        ''' TM6.1X
        ''' </summary>
        ''' <param name="strTitle">New title. </param>
        ''' <returns>True if the function completed successfully.</returns>
        ''' <remarks>
        ''' Sets a new title for the current column. An empty title is rejected.
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Public Function SetColumnTitle(ByVal strTitle As String) As Boolean

            ' Visual Basic string comparison treats Nothing as equal to "", so a Nothing title is
            ' rejected as well.
            If strTitle = "" Then Return False

            m_MySalColumn.HeaderText = strTitle
            Return True

        End Function


        ''' -----------------------------------------------------------------------------
        ''' Function:	SetColumnWidth
        ''' 
        ''' <summary>
        ''' Sets the width of the column.
        ''' TM6.1X
        ''' </summary>
        ''' <param name="intFormUnits">New column width, in form units.</param>
        ''' <returns>True if the function completed successfully.</returns>
        ''' <remarks>
        ''' Sets the width of the current column.
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Public Function SetColumnWidth(ByVal intFormUnits As Decimal) As Boolean

            Try
                ' The parameter is reused to hold the pixel value from here on.
                intFormUnits = CDec(SalWindows.FormUnitsToPixels(intFormUnits, False, m_MySalGrid.FindForm()))

                m_MySalColumn.ColumnWidth = Convert.ToDouble(intFormUnits)

                Return True

            Catch ex As System.Exception
                ' After logging, control reaches End Function and the function returns the default
                ' False.
                SalTrace.WriteLine("SalColumn", "SetColumnWidth", "Exception occured: " & ex.Message, TraceLevel.Error)
            End Try


        End Function


        Public Function MTblGetCellBackColor(ByVal nRow As Long, ByRef nColor As Long) As Boolean
        End Function


        Public Function MTblSetCellBackColor(ByVal nRow As Long, ByVal nColor As Long, _
                ByVal nFlags As Long) As Boolean

            Return False

        End Function


        Public Function MTblDisableCell(ByVal nRow As Long, ByVal bDisable As Boolean) _
                As Boolean


            Return False

        End Function


        Public Function MTblIsCellDisabled(ByVal nRow As Long) As Boolean
            Try


            Catch ex As System.Exception
                SalTrace.WriteLine("SalColumn", "MTblIsCellDisabled", ex.Message, TraceLevel.Error)
            End Try

            Return False

        End Function


    End Class

End Namespace
