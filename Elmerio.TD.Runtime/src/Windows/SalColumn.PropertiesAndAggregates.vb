Option Strict Off
Option Explicit On

Imports Elmerio.TD.Runtime.SalSystem
Imports Elmerio.TD.Runtime.Application
Imports Elmerio.TD.Runtime.Wpf.Emulation

Namespace Windows
Partial Public Class SalColumn
    Implements ISalField
    Implements IMessageable
    Implements ISalList
    Implements ISalCheckable
    Implements SalSystem.IVarLookupColumn

#Region "Member Variables"
    ' The column of a datagrid we are bound to

    ' The datagrid we are a part of

    ' The index of the data column in the column collection

    ' The picture clause that applies to this column

    ' Keeps the mask for CMatchesMask
    ' Snippet of code from SAL Listings

    ' Country code

    ' Alignment

    ' Keeps track of invalidated aggregate functions

    ' Keeps track of checkbox checked/unchecked values

    ' Boolean to keep track if we ignore case in the AutoCheckBox Code

    ' An array to hold cell coloring

#End Region

    Public Function VisListSetValue(ByVal nIdx As Long, ByVal newValue As Long) As Long Implements ISalList.VisListSetValue
        Try
            ' Only drop-down columns hold a list. Every other column type returns -1.
            If Not TypeOf Me.m_MySalColumn Is DataGrid.DropDownColumn Then
                Return -1L
            End If

            Dim ddc As DataGrid.DropDownColumn = m_MySalColumn

            ' Make sure nIdx is inbounds
            If nIdx < 0 OrElse nIdx >= ddc.Items.Count Then
                Return -1L
            End If

            ' Set the value in the dropdown
            ddc.Items(CInt(nIdx)) = newValue.ToString

            Return 0L
        Catch ex As Exception
            ' Any failure is logged and reported as -1, the same result as a bad index.
            SalTrace.WriteLine("SalColumn", "VisListSetValue", "Exception occured: " + ex.Message, TraceLevel.Error)
            Return -1L
        End Try
    End Function

    Public Function VisListInsertColor(ByVal nIdx As Long, ByVal newText As String, ByVal newColor As Long) As Long Implements ISalList.VisListInsertColor
        Return -1L
    End Function

    Public Function VisListAddColor(ByVal newText As String, ByVal newColor As Long) As Long Implements ISalList.VisListAddColor
        Return -1L
    End Function

    Public Function VisListAddPicture(ByVal sText As String, ByVal hPicNormal As Integer, ByVal hPicSelect As Integer) As Long Implements ISalList.VisListAddPicture

    End Function

    Public Function VisListAddPictureValue(ByVal sText As String, ByVal hPicNormal As Integer, ByVal hPicSelect As Integer, ByVal value As Long) As Long Implements ISalList.VisListAddPictureValue

    End Function

    Public Function VisListGetPicture(ByVal index As Long, ByRef hPicNormal As Integer, ByRef hPicSelect As Integer) As Boolean Implements ISalList.VisListGetPicture

    End Function

    Public Function VisListInsertPicture(ByVal index As Long, ByVal sText As String, ByVal hPicNormal As Integer, ByVal hPicSelect As Integer) As Long Implements ISalList.VisListInsertPicture

    End Function

    Public Function VisListInsertPictureValue(ByVal index As Long, ByVal sText As String, ByVal hPicNormal As Integer, ByVal hPicSelect As Integer, ByVal value As Long) As Long Implements ISalList.VisListInsertPictureValue

    End Function

    Public Function VisListSetPicture(ByVal index As Long, ByVal hPicNormal As Integer, ByVal hPicSelect As Integer) As Long Implements ISalList.VisListSetPicture

    End Function

    Public Function VisListGetFlags(ByVal nIdx As Long) As Long Implements ISalList.VisListGetFlags
        Return -1L
    End Function

    Public Function VisListGetDropDownState() As Boolean Implements ISalList.VisListGetDropDownState
        Return False
    End Function

    Public Function VisListGetIndexFromPoint(ByVal pointX As Long, ByVal pointY As Long) As Long Implements ISalList.VisListGetIndexFromPoint
        SalTrace.WriteLine("SalColumn", "VisListGetIndexFromPoint", "Function not implemented for Column DropDowns", TraceLevel.Warning)
        Return -1L
    End Function

    Public Function IsButtonChecked() As Boolean Implements ISalCheckable.IsButtonChecked

    End Function

    Public Property Sorted As Boolean
        Get
            Return mSort
        End Get
        Set(ByVal newVal As Boolean)
            mSort = newVal

            ' Sorting happens only when the flag is set to True, and only on the items present at
            ' that moment. Setting False does not restore the prior order.
            If mSort AndAlso TypeOf Me.m_MySalColumn Is DataGrid.DropDownColumn Then
                Dim ddc As DataGrid.DropDownColumn = Me.m_MySalColumn
                ddc.Sort()
            End If
        End Set
    End Property

    Public Property SummaryStatistic As String
        Get

        End Get
        Set(ByVal newVal As String)
            ' Names map to codes: None 0, Minimum 1, Maximum 2, Total 3, Average 4, Count 5, User
            ' Value 6. Unrecognised names are ignored and leave the current aggregate unchanged.
            Select Case newVal
                Case "None"
                    SetAggregateFunction(0)
                Case "Minimum"
                    SetAggregateFunction(1)
                Case "Maximum"
                    SetAggregateFunction(2)
                Case "Total"
                    SetAggregateFunction(3)
                Case "Average"
                    SetAggregateFunction(4)
                Case "Count"
                    SetAggregateFunction(5)
                Case "User Value"
                    SetAggregateFunction(6)
            End Select
        End Set
    End Property

    Public Property VerticalScroll As Boolean
        Get
            Return False
        End Get
        Set(ByVal newVal As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' Determines whether or not to translate 'Null' values back to Sybase nulls
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property TranslateNulls As Boolean
        Get
            Return m_TranslateNulls
        End Get
        Set(ByVal value As Boolean)
            m_TranslateNulls = value
        End Set
    End Property

    ' Provides a method of storing SalColumn specific properties
    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content)> _
Public ReadOnly Property SalProperties() As SalPropertyCollection
        Get
            Return Me.m_SalProperties
        End Get
    End Property

    ''' <summary>
    ''' The column index of this object
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ColumnIndex As Integer
        Get
            Return m_intColumnIndex
        End Get

        Set(ByVal Value As Integer)
            m_intColumnIndex = Value
        End Set
    End Property

    ' Sets and gets the country code
    Public Property Country() As Elmerio.TD.Runtime.SalSystem.SalFormat.Country
        Get
            Return m_Country
        End Get

        Set(ByVal Value As Elmerio.TD.Runtime.SalSystem.SalFormat.Country)
            m_Country = Value
        End Set
    End Property

    ''' <summary>
    ''' The Label of this column
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Label As Wpf.Emulation.Label
        Get
            Return m_lblMyLabel
        End Get
        Set(ByVal value As Wpf.Emulation.Label)
            m_lblMyLabel = value
        End Set
    End Property

    Public Property LabelName As String
        Get
            Return m_labelName
        End Get
        Set(value As String)
            m_labelName = value
        End Set
    End Property

    ' Gets and sets the column keepmask flag
    Public Property KeepMaskLocal() As Boolean
        Get
            Return m_FieldKeepMask

        End Get
        Set(ByVal Value As Boolean)
            m_FieldKeepMask = Value
        End Set
    End Property

    ''' <summary>
    ''' An enum to describe the different justifications
    ''' </summary>
    ''' <remarks>Needed to duplicate it here to properly display it in the interface, otherwise it shows the alignment enum instead</remarks>
    Public Enum Justification
        Left = 1
        Right = 2
        Center = 4
        Full = 5
        General = 3
        Near = Left
        Far = Right
        Justify = Full
    End Enum

    ''' <summary>
    ''' The text justification of this column
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Justify() As Justification
        Get
            Return m_JustifyFlag
        End Get
        Set(ByVal Value As Justification)
            Dim theAlignment As System.Windows.TextAlignment

            ' General shares Left alignment, but m_JustifyFlag still records General. A value
            ' outside the enum leaves theAlignment at its default, TextAlignment.Left.
            Select Case Value
                Case Justification.Center
                    theAlignment = System.Windows.TextAlignment.Center
                Case Justification.Right
                    theAlignment = System.Windows.TextAlignment.Right
                Case Justification.Left
                    theAlignment = System.Windows.TextAlignment.Left
                Case Justification.Full
                    theAlignment = System.Windows.TextAlignment.Justify
                Case Justification.General
                    theAlignment = System.Windows.TextAlignment.Left
            End Select

            ' Requires m_MySalColumn to be set. The flag is stored only after the column takes the
            ' alignment.
            m_MySalColumn.TextAlignment = theAlignment
            m_JustifyFlag = Value
        End Set
    End Property


    Public Property MaxDataLength() As Long Implements ISalField.MaxDataLength
        Get
            Return m_maxDataLength

        End Get
        Set(ByVal Value As Long)
            m_maxDataLength = Value

            ' update datatable and datagrid
            Dim dc As DataColumn = m_MySalGrid.DataTable.Columns(m_intColumnIndex)

            ' Will only set MaxLength with strings
            If dc.DataType Is GetType(String) Then
                ' DataColumn.MaxLength applies to string columns only. CInt throws
                ' OverflowException for values above Integer.MaxValue.
                dc.MaxLength = CInt(Value)
            End If

            If TypeOf m_MySalColumn Is Common.IDataGridTextColumn Then
                CType(m_MySalColumn, Common.IDataGridTextColumn).MaxLength = CInt(Value)
            ElseIf TypeOf m_MySalColumn Is Common.IDataGridComboColumn Then
                CType(m_MySalColumn, Common.IDataGridComboColumn).MaxLength = CInt(Value)
            End If
        End Set

    End Property

    ' Strips masks from a value
    Protected ReadOnly Property StrippedText() As String
        Get
            ' Get the value we'll work with

            Dim cellValue As String
            If TypeOf m_MySalColumn Is DataGrid.CheckBoxColumn OrElse TypeOf m_MySalColumn Is DataGrid.RadioButtonColumn Then
                Dim s As Object = Me.CurrentCellValue

                ' Nothing maps to the unchecked value. "True" or "1" map to the checked value, and
                ' anything else maps to unchecked.
                If s Is Nothing Then
                    cellValue = UnCheckBoxValue
                Else
                    Dim sVal As String = s.ToString

                    If sVal = "True" OrElse sVal = "1" Then
                        cellValue = CheckBoxValue
                    Else
                        cellValue = UnCheckBoxValue
                    End If
                End If
            Else
                cellValue = Me.Text
            End If

            ' The mask is kept when there is none, or when both the global SalFormat.KeepMask and
            ' this column's KeepMaskLocal are set. If StripMask returns False, the raw cell value
            ' is returned below.
            If m_strMask = "" OrElse (SalFormat.KeepMask AndAlso KeepMaskLocal) Then
                Return cellValue
            Else

                Dim tText As String = cellValue
                If SalFormat.StripMask(tText, m_strMask) Then
                    Return tText
                End If
            End If

            Return cellValue
        End Get
    End Property

    Protected ReadOnly Property StrippedText(ByVal rowIdx As Long) As String
        Get
            ' Get the value we'll work with

            Dim cellValue As String
            If TypeOf m_MySalColumn Is DataGrid.CheckBoxColumn OrElse TypeOf m_MySalColumn Is DataGrid.RadioButtonColumn Then
                ' DBNull counts as unchecked. Unlike the parameterless StrippedText, only the text
                ' "True" counts as checked here, not "1".
                If Not TypeOf Me(rowIdx) Is System.DBNull Then
                    If CellText(rowIdx) = "True" Then
                        cellValue = CheckBoxValue
                    Else
                        cellValue = UnCheckBoxValue
                    End If
                Else
                    cellValue = UnCheckBoxValue
                End If
            Else
                cellValue = CellText(rowIdx)
            End If

            ' Same masking rule as the current-cell StrippedText, applied to the given row.
            If m_strMask = "" OrElse (SalFormat.KeepMask AndAlso KeepMaskLocal) Then
                Return cellValue
            Else

                Dim tText As String = cellValue
                If SalFormat.StripMask(tText, m_strMask) Then
                    Return tText
                End If
            End If

            Return cellValue
        End Get
    End Property

    Public Property CheckBoxValue As String
        Get
            Return m_CheckedValue
        End Get
        Set(ByVal value As String)
            m_CheckedValue = value

            ' The field and the grid column are updated together. Radio-button columns take the
            ' value as OnValue, checkbox columns as CheckedValue, and other columns only keep the
            ' field.
            If TypeOf m_MySalColumn Is DataGrid.RadioButtonColumn Then
                CType(m_MySalColumn, DataGrid.RadioButtonColumn).OnValue = value
            ElseIf TypeOf m_MySalColumn Is DataGrid.CheckBoxColumn Then
                CType(m_MySalColumn, DataGrid.CheckBoxColumn).CheckedValue = value
            End If
        End Set
    End Property

    Public Property UnCheckBoxValue As String
        Get
            Return m_UnCheckedValue
        End Get
        Set(ByVal value As String)
            m_UnCheckedValue = value

            ' Mirrors CheckBoxValue: radio-button columns take OffValue, checkbox columns
            ' UncheckedValue.
            If TypeOf m_MySalColumn Is DataGrid.RadioButtonColumn Then
                CType(m_MySalColumn, DataGrid.RadioButtonColumn).OffValue = value
            ElseIf TypeOf m_MySalColumn Is DataGrid.CheckBoxColumn Then
                CType(m_MySalColumn, DataGrid.CheckBoxColumn).UncheckedValue = value
            End If
        End Set
    End Property

    Public Property IsRunTimeColumn As Boolean
        Get
            Return m_blnIsRunTimeColumn
        End Get
        Set(ByVal value As Boolean)
            m_blnIsRunTimeColumn = value
        End Set
    End Property

    ' Destroys the m_CellColorStyle array, if need be
    Friend Sub KillCellStyleArray()
        m_CellColorStyle = Nothing
    End Sub

    ''' <summary>
    '''  A boolean that determines whether or not to do a case-sensitive Checkbox comparison
    ''' </summary>
    ''' <value>True, if the comparison should be case-insensitive, false otherwise. False by default.</value>
    ''' <remarks></remarks>
    Public Property IgnoreCase As Boolean
        Get
            Return m_IgnoreCase
        End Get
        Set(ByVal value As Boolean)
            m_IgnoreCase = value
        End Set
    End Property

    Friend ReadOnly Property ColumnContextMenu() As SalContextMenu
        Get
            Return m_ContextMenu
        End Get
    End Property

#Region "Undo routines"

    Friend Property PreviousValue() As String
        Get
            Return m_strPreviousValue
        End Get
        Set(ByVal Value As String)
            m_strPreviousValue = Value
        End Set
    End Property

    Friend Property CanUndo() As Boolean
        Get
            Return m_bCanUndo
        End Get
        Set(ByVal Value As Boolean)
            m_bCanUndo = Value
        End Set
    End Property
#End Region

#Region "Combo handling"

    Public Property AutoDropDown As Boolean
        Get
            Return mAutoDropDown
        End Get
        Set(ByVal value As Boolean)
            mAutoDropDown = value
            If TypeOf m_MySalColumn Is Common.IDataGridComboColumn Then
                CType(m_MySalColumn, Common.IDataGridComboColumn).AutoDropDown = value
            End If
        End Set
    End Property

    Public Property AllowTextEditing As Boolean
        Get
            Return mAllowTextEditing
        End Get
        Set(ByVal value As Boolean)
            mAllowTextEditing = value
            If TypeOf m_MySalColumn Is Common.IDataGridComboColumn Then
                CType(m_MySalColumn, Common.IDataGridComboColumn).AllowTextEditing = value
            End If
        End Set
    End Property
#End Region

    ''' <summary>
    ''' The flag lives on the grid, so setting it through any column affects every column of that
    ''' grid.
    ''' </summary>
    Protected Friend Property SetValueByCode As Boolean
        Get
            Return m_MySalGrid.SetValueByCode
        End Get
        Set(ByVal value As Boolean)
            m_MySalGrid.SetValueByCode = value
        End Set
    End Property

    ' Sets the aggregate function of the column
    Friend Sub SetAggregateFunction(ByVal newFcn As Long)
        ' Only supporting text columns for now
        If Not TypeOf m_MySalColumn Is DataGrid.TextColumn Then
            Exit Sub
        End If

        ' Get the column we'll work with
        Dim dCol As DataGrid.TextColumn

        dCol = m_MySalColumn

        ' Removing clears the footer style and recalculates only when an aggregate existed.
        ' m_FooterCaption is kept.
        If newFcn = 0 Then
            ' Remove any aggregate
            If dCol.AggregateFunctions.Count > 0 Then
                dCol.AggregateFunctions.Clear()
                dCol.FooterCellStyle = Nothing
                m_MySalGrid.CalculateAggregates()
            End If
            Exit Sub
        End If

        Dim oldFcn As Long

        ' Get the current aggregate function

        ' First, check if there are any
        If dCol.AggregateFunctions.Count > 0 Then
            ' Convert current aggregate to summary code value
            If TypeOf dCol.AggregateFunctions(0) Is DataGrid.CountFunction Then
                oldFcn = 5
            ElseIf TypeOf dCol.AggregateFunctions(0) Is Telerik.Windows.Data.SumFunction Then
                oldFcn = 3
            ElseIf TypeOf dCol.AggregateFunctions(0) Is Telerik.Windows.Data.AverageFunction Then
                oldFcn = 4
            ElseIf TypeOf dCol.AggregateFunctions(0) Is Telerik.Windows.Data.MinFunction Then
                oldFcn = 1
            ElseIf TypeOf dCol.AggregateFunctions(0) Is Telerik.Windows.Data.MaxFunction Then
                oldFcn = 2
            ElseIf TypeOf dCol.AggregateFunctions(0) Is DataGrid.InvalidatedAggregateFunction Then
                oldFcn = -1
            ElseIf TypeOf dCol.AggregateFunctions(0) Is DataGrid.UserDefinedAggregateFunction Then
                oldFcn = 6
            End If
        End If

        ' If no change, return immediately
        If oldFcn = newFcn Then
            Exit Sub
        End If

        'Exception is that count can be used on all types of data

        If newFcn <> 5 AndAlso Not Me.DataType = SalWindows.DT_Number Then

            ' Count (5) is allowed on any DataType. Every other code, including -1 and 6, needs
            ' DataType 3, except that DataType 2 also allows Minimum (1) and Maximum (2). A
            ' rejected change exits before Clear, so the existing aggregate stays in place.
            If Not (Me.DataType = SalWindows.DT_DateTime AndAlso (newFcn = 2 OrElse newFcn = 1)) Then
                Exit Sub ' can't convert to this type
            End If

        End If

        ' Clear whatever aggregates have been added
        ' and set new aggregate.
        dCol.AggregateFunctions.Clear()

        ' Create new function
        Dim newFunc As Telerik.Windows.Data.AggregateFunction
        Dim newLabel As String

        Select Case newFcn
            'No function option
            Case -1
                ' -1 installs a placeholder and leaves newLabel unset. The function code saved by
                ' InvalidateAggregate brings the real function back later.
                newFunc = New DataGrid.InvalidatedAggregateFunction

            Case 5
                newFunc = New DataGrid.CountFunction(Me.m_intColumnIndex)
                newLabel = "Count"

            Case 3
                newFunc = New Telerik.Windows.Data.SumFunction()
                newLabel = "Total"
            Case 4
                newFunc = New Telerik.Windows.Data.AverageFunction()
                newLabel = "Average"
            Case 1
                newFunc = New Telerik.Windows.Data.MinFunction()
                newLabel = "Minimum"
            Case 2
                newFunc = New Telerik.Windows.Data.MaxFunction()
                newLabel = "Maximum"
            Case 6
                newFunc = New DataGrid.UserDefinedAggregateFunction()
                newLabel = ""

        End Select

        ' Invalidating (-1) and restoring from an invalidated state (old code -1) both leave
        ' m_FooterCaption alone, so the caption from before invalidation survives the round trip.
        ' User Value (6) sets it to an empty caption.
        If Not newFcn = -1 AndAlso Not oldFcn = -1 Then
            ' Invalidated column doesn't change the column header

            m_FooterCaption = newLabel
        End If

        ' Now add that function
        dCol.AggregateFunctions.Add(newFunc)

        ' The footer format changes only when a picture exists. See UpdateFooterFormat for which
        ' pictures change it.
        If Not m_strPicture = "" Then
            UpdateFooterFormat()
        End If

        ' Cause datagrid to update
        m_MySalGrid.CalculateAggregates()

        ' Change footer cell appearance, if need be
        If Not newFcn = -1 Then
            ' Calculated aggregates are right-aligned and the invalidated placeholder is centred.
            ' This runs after m_FooterCaption is set, so the new style carries the new caption.
            dCol.FooterCellStyle = CreateFooterStyle(System.Windows.HorizontalAlignment.Right)
        Else
            dCol.FooterCellStyle = CreateFooterStyle(System.Windows.HorizontalAlignment.Center)
        End If
    End Sub

    ''' <summary>
    ''' Only a User Value aggregate accepts a value. Any other column or aggregate returns False and
    ''' leaves the grid unchanged.
    ''' </summary>
    Friend Function SetSummaryValue(ByVal newValue As String) As Boolean
        If TypeOf m_MySalColumn Is DataGrid.TextColumn Then
            If CType(m_MySalColumn, DataGrid.TextColumn).AggregateFunctions.Count > 0 Then
                If TypeOf CType(m_MySalColumn, DataGrid.TextColumn).AggregateFunctions(0) Is DataGrid.UserDefinedAggregateFunction Then

                    CType(CType(m_MySalColumn, DataGrid.TextColumn).AggregateFunctions(0), DataGrid.UserDefinedAggregateFunction).Value = newValue
                    ' Recalculate so the footer shows the value just set.
                    m_MySalGrid.CalculateAggregates()
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    Protected Sub InvalidateAggregate()
        ' Invalidates an aggregate

        ' Get the current aggregate function (before the invalidated one was set)
        ' and add to list if it is valid

        Dim oldFcn As Long = 0
        ' The wrapped column must be a DataGrid.TextColumn. InvalidateIfNeeded checks this before
        ' calling.
        Dim dCol As DataGrid.TextColumn

        ' Get the column we'll work with
        dCol = m_MySalColumn

        ' Get the summary statistic
        If dCol.AggregateFunctions.Count > 0 Then
            ' Convert current aggregate to summary code value
            If TypeOf dCol.AggregateFunctions(0) Is DataGrid.CountFunction Then
                oldFcn = 5
            ElseIf TypeOf dCol.AggregateFunctions(0) Is Telerik.Windows.Data.SumFunction Then
                oldFcn = 3
            ElseIf TypeOf dCol.AggregateFunctions(0) Is Telerik.Windows.Data.AverageFunction Then
                oldFcn = 4
            ElseIf TypeOf dCol.AggregateFunctions(0) Is Telerik.Windows.Data.MinFunction Then
                oldFcn = 1
            ElseIf TypeOf dCol.AggregateFunctions(0) Is Telerik.Windows.Data.MaxFunction Then
                oldFcn = 2
            ElseIf TypeOf dCol.AggregateFunctions(0) Is DataGrid.InvalidatedAggregateFunction Then
                oldFcn = -1
            ElseIf TypeOf dCol.AggregateFunctions(0) Is DataGrid.UserDefinedAggregateFunction Then
                oldFcn = 6
            End If
        End If

        ' If can't save old aggregate, don't invalidate
        If oldFcn = -1 Or oldFcn = 0 Or oldFcn = 6 Then
            Exit Sub
        Else
            ' Save old aggregate function in mInvalidatedAggregate
            mInvalidatedAggregate = oldFcn
        End If

        SetAggregateFunction(-1)
    End Sub

    ' Invalidates an aggregate, but only if there is already one declared
    Protected Sub InvalidateIfNeeded()
        ' Get the column we'll work with
        If TypeOf m_MySalColumn Is DataGrid.TextColumn Then
            If CType(m_MySalColumn, DataGrid.TextColumn).AggregateFunctions.Count > 0 Then
                InvalidateAggregate()
            End If
        End If
    End Sub

    ' Restores invalidated aggregate function for this column
    Friend Sub ReinstateAggregate()
        ' This cast requires a DataGrid.TextColumn. Only an invalidated aggregate is replaced,
        ' using the code InvalidateAggregate saved. Because the old code is -1, the footer caption
        ' is not rewritten.
        If CType(m_MySalColumn, DataGrid.TextColumn).AggregateFunctions.Count > 0 Then
            If TypeOf CType(m_MySalColumn, DataGrid.TextColumn).AggregateFunctions(0) Is DataGrid.InvalidatedAggregateFunction Then
                SetAggregateFunction(mInvalidatedAggregate)
            End If
        End If
    End Sub

    ' Sets aggregate label
    Friend Sub SetAggregateLabel(ByVal label As String)
        ' Get column
        If Not TypeOf m_MySalColumn Is DataGrid.TextColumn Then
            Exit Sub
        End If

        Dim dCol As DataGrid.TextColumn = m_MySalColumn

        ' Stores the caption before building the style, because CreateFooterStyle copies
        ' m_FooterCaption into the template.
        m_FooterCaption = label

        dCol.FooterCellStyle = CreateFooterStyle(System.Windows.HorizontalAlignment.Right)
    End Sub

    ' Creates a footer style

    Friend Function CreateFooterStyle(ByVal alignment As System.Windows.HorizontalAlignment) As System.Windows.Style
        ' Create new style
        Dim footerCellStyle As System.Windows.Style = New System.Windows.Style(GetType(Global.Telerik.Windows.Controls.GridView.GridViewFooterCell))
        Dim setter1 As System.Windows.Setter = New System.Windows.Setter()

        ' format footer
        Dim newTemplate As System.Windows.Controls.ControlTemplate = New System.Windows.Controls.ControlTemplate(GetType(Global.Telerik.Windows.Controls.GridView.GridViewFooterCell))
        Dim borderFactory As System.Windows.FrameworkElementFactory

        ' Create the footer cell border
        borderFactory = New System.Windows.FrameworkElementFactory(GetType(System.Windows.Controls.Border), "PART_FooterCellBorder")
        Dim stackFactory As System.Windows.FrameworkElementFactory = New System.Windows.FrameworkElementFactory(GetType(System.Windows.Controls.StackPanel))
        Dim labelFactory As System.Windows.FrameworkElementFactory = New System.Windows.FrameworkElementFactory(GetType(System.Windows.Controls.Label))
        ' The caption is copied into the template when the style is built. A later change to
        ' m_FooterCaption shows only after a new style is assigned, as SetAggregateLabel does.
        labelFactory.SetValue(System.Windows.Controls.ContentControl.ContentProperty, m_FooterCaption)
        stackFactory.AppendChild(labelFactory)
        Dim presenterFactory As System.Windows.FrameworkElementFactory = New System.Windows.FrameworkElementFactory(GetType(System.Windows.Controls.ContentPresenter))
        ' Alignment applies to the aggregate result only. The caption label sits above it in the
        ' vertical StackPanel.
        presenterFactory.SetValue(System.Windows.FrameworkElement.HorizontalAlignmentProperty, alignment)
        stackFactory.AppendChild(presenterFactory)
        borderFactory.AppendChild(stackFactory)

        newTemplate.VisualTree = borderFactory

        setter1.Value = newTemplate
        setter1.Property = System.Windows.Controls.Control.TemplateProperty
        footerCellStyle.Setters.Add(setter1)

        Return footerCellStyle

    End Function

    ' Updates the format string for an aggregate, if need be
    Friend Sub UpdateFooterFormat()
        ' Only can do this if this column has an aggregate

        If TypeOf m_MySalColumn Is DataGrid.TextColumn Then
            ' An empty picture clears the result format. A picture starting with "$" formats as
            ' currency, for example 1234.5 shown as $1,234.50 under en-US culture. Any other
            ' picture keeps the current format string.
            If CType(m_MySalColumn, DataGrid.TextColumn).AggregateFunctions.Count > 0 Then
                ' Determine if it is money
                If m_strPicture = "" Then
                    CType(m_MySalColumn, DataGrid.TextColumn).AggregateFunctions(0).ResultFormatString = ""
                ElseIf m_strPicture.StartsWith("$") Then
                    CType(m_MySalColumn, DataGrid.TextColumn).AggregateFunctions(0).ResultFormatString = "{0:C}"
                End If

            End If
        End If
    End Sub

#Region "Checkbox handling"

    Private Sub InitializeCheckBoxColumn()
        ' this routine should do everything necessary to make a normal column into a checkbox column
    End Sub

    Protected Friend Sub DefineCheckboxValue(ByVal newValue As String, ByVal checked As Boolean)
        If checked Then
            ' True sets the checked value and False sets the unchecked value. Both paths also
            ' update the grid column through the property setters.
            CheckBoxValue = newValue
        Else
            UnCheckBoxValue = newValue
        End If
    End Sub

    Protected Sub SetCheckBoxValue(ByVal newValue As String)
        ' Only DataType 5 gets case folding and a TextChange call. With IgnoreCase, ToUpper is
        ' called on CheckBoxValue and UnCheckBoxValue, so both must be non-Nothing before this
        ' runs.
        If DataType = SalWindows.DT_String Then
            ' for character columns
            ' we're setting the checkbox value (i.e. checked)
            ' if the value has not already been set
            ' then setting this new value, updates the checked value

            ' this seems backward, but is what SAL does -- the first value seen is checked, the next is unchecked
            ' source: www.sybase.com/detail?id=1013090
            ' so, buttons with two groups:
            '               Foo       Fooo
            '   Checked     Foo       Foo
            '   UnChecked   Fooo      <another value that is not checked values>
            '
            '   works but, for example:
            '               foo       foo
            '   Checked     foo       n/a 
            '   UnChecked   foo       n/a
            '
            '   doesn't
            '
            If (IgnoreCase AndAlso (newValue.ToUpper <> CheckBoxValue.ToUpper AndAlso newValue.ToUpper <> UnCheckBoxValue.ToUpper)) OrElse (Not IgnoreCase AndAlso (newValue <> CheckBoxValue AndAlso newValue <> UnCheckBoxValue)) Then
                ' A value matching neither stored value becomes the new unchecked value. For
                ' example, with checked "Yes" and unchecked "No", "Maybe" replaces "No".
                DefineCheckboxValue(newValue, False)
            ElseIf IgnoreCase Then
                ' A case-insensitive match is rewritten to the stored spelling, so "yes" is
                ' written as "Yes" when the checked value is "Yes".
                If newValue.ToUpper = CheckBoxValue.ToUpper Then
                    newValue = CheckBoxValue
                ElseIf newValue.ToUpper = UnCheckBoxValue.ToUpper Then
                    newValue = UnCheckBoxValue
                End If
            End If

            FormatData(newValue)
            TextChange()
        Else
            ' for all other data types 
            ' we assume checked and unchecked values were predefined
            If newValue <> CheckBoxValue AndAlso newValue <> UnCheckBoxValue Then
                ' Other data types compare case-sensitively and never call TextChange.
                DefineCheckboxValue(newValue, False)
            End If

            FormatData(newValue)
        End If
    End Sub

    Friend Sub FocusColumn()
        ' Focus moves only when the grid's current row is in 0 to RowCount - 1. Otherwise nothing
        ' happens.
        If m_MySalGrid.CurrentRowNum >= 0 AndAlso m_MySalGrid.CurrentRowNum < m_MySalGrid.RowCount Then
            m_MySalGrid.FocusOnCell(m_MySalGrid.CurrentRowNum, m_intColumnIndex)
        End If
    End Sub

    Public Function FmtSetInputMask(ByVal strMask As String) As Boolean
        Return True
    End Function

#End Region

End Class
End Namespace
