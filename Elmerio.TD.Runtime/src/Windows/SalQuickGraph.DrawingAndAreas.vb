Imports System.ComponentModel
Imports System.Drawing.Printing
Imports Elmerio.TD.Runtime.Automation
Imports Elmerio
Imports Elmerio.TD.Runtime.SalSystem
Imports System.Runtime.InteropServices
Imports Elmerio.TD.Runtime.Windows
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports Elmerio.TD.Runtime.Wpf.Emulation.Efc.Deprecated

Namespace Windows
   Partial Public Class SalQuickGraph
   Inherits Elmerio.TD.Runtime.Wpf.Emulation.Panel
   Implements ISalControl
   Implements ISalDragDrop
   Implements IDockingControl

#Region "FUNCTIONS"

   ''' <summary>
   ''' Sets the data for the specified chart series using an X category.
   ''' </summary>
   ''' <param name="hWnd">An IRWSWindow reference.</param>
   ''' <param name="index">Chart series index to set.</param>
   ''' <param name="points">Number of data points.</param>
   ''' <param name="YValue1">Array of 1st data values to append or add.</param>
   ''' <param name="YValue2">Array of 2nd data values to append or add.</param>
   ''' <param name="XValue">Array of X category strings to set for new points.</param>
   ''' <returns>TRUE or FALSE indicates success or failure.</returns>
   Public Shared Function SetChartDataWithXCategory2(ByVal hWnd As ISalWindow, _
               ByVal index As Long, _
               ByVal points As Long, _
               ByVal YValue1 As SalNumericArray(Of SalDecimal), _
               ByVal YValue2 As SalNumericArray(Of SalDecimal), _
               ByVal XValue As SalArray(Of String)) As Boolean
      ' A null or wrong handle only writes a warning trace and returns False; it never throws.
      ' Every shared function below repeats this guard, so a False result means either a bad
      ' handle or a failure reported by the graph.
      If (hWnd Is Nothing) Then
         SalTrace.WriteLine("SalQuickGraph", "SetChartDataWithXCategory2", "hWnd is null", TraceLevel.Warning)
         Return False
      End If
      ' TypeOf ... Is also accepts subclasses of SalQuickGraph. It is checked before the CType
      ' further down, so that cast cannot throw for a handle that gets past this point.
      If (Not TypeOf (hWnd) Is SalQuickGraph) Then
         SalTrace.WriteLine("SalQuickGraph", "SetChartDataWithXCategory2", "hWnd is not a QuickGraph", TraceLevel.Warning)
         Return False
      End If

      ' Both value arrays and the category array are converted before the graph is touched. The
      ' graph therefore only ever receives Double() and String(), never the SalDecimal or Sal
      ' array wrappers.
      Dim YValue1Array As Double() = ToDoubleArray(YValue1)
      Dim YValue2Array As Double() = ToDoubleArray(YValue2)

      Dim XValueArray As String() = ToStringArray(XValue)

      ' The index and points values are passed through unchanged. No check against the array
      ' lengths happens at this level.
      CType(hWnd, SalQuickGraph).__Graph.SetChartDataWithXCategory2(index, points, YValue1Array, YValue2Array, XValueArray)
      ' True here only means the handle was a SalQuickGraph. Any failure inside the graph call is
      ' not reflected in this result.
      Return True
   End Function

   ''' <summary>
   '''Sets the data for the specified chart series using an x- and y-axes.
   ''' </summary>
   ''' <param name="hWnd">An IRWSWindow reference.</param>
   ''' <param name="index">Chart series index to set.</param>
   ''' <param name="points">Number of data points.</param>
   ''' <param name="YValue1">Array of 1st underlay data values to append or add.</param>
   ''' <param name="YValue2">Array of 2nd underlay data values to append or add.</param>
   ''' <param name="YValue3">Array of 3rd overlay data values to append or add.</param>
   ''' <param name="YValue4">Array of 4th overlay data values to append or add.</param>
   ''' <param name="XValue">Array of X data values to set for new points.</param>
   ''' <returns>TRUE or FALSE indicates success or failure.</returns>
   Public Shared Function SetChartData4(ByVal hWnd As ISalWindow, _
               ByVal index As Long, _
               ByVal points As Long, _
               ByVal YValue1 As SalNumericArray(Of SalDecimal), _
               ByVal YValue2 As SalNumericArray(Of SalDecimal), _
               ByVal YValue3 As SalNumericArray(Of SalDecimal), _
               ByVal YValue4 As SalNumericArray(Of SalDecimal), _
               ByVal XValue As SalNumericArray(Of SalDecimal)) As Boolean
      If (hWnd Is Nothing) Then
         SalTrace.WriteLine("SalQuickGraph", "SetChartData4", "hWnd is null", TraceLevel.Warning)
         Return False
      End If
      If (Not TypeOf (hWnd) Is SalQuickGraph) Then
         SalTrace.WriteLine("SalQuickGraph", "SetChartData4", "hWnd is not a QuickGraph", TraceLevel.Warning)
         Return False
      End If

      ' All five arrays are converted, including the numeric X values. This differs from the
      ' XCategory variants, which pass X as strings.
      Dim YValue1Array As Double() = ToDoubleArray(YValue1)
      Dim YValue2Array As Double() = ToDoubleArray(YValue2)
      Dim YValue3Array As Double() = ToDoubleArray(YValue3)
      Dim YValue4Array As Double() = ToDoubleArray(YValue4)
      Dim XValueArray As Double() = ToDoubleArray(XValue)

      ' The argument order (underlay Y1, Y2, then overlay Y3, Y4, then X) must match the graph
      ' method's parameter order exactly. The arrays are all Double(), so swapping two of them
      ' would still compile.
      CType(hWnd, SalQuickGraph).__Graph.SetChartData4(index, points, YValue1Array, YValue2Array, YValue3Array, YValue4Array, XValueArray)
      Return True
   End Function

   ''' <summary>
   ''' Sets the data for the specified chart series using an x- and y-axes.
   ''' </summary>
   ''' <param name="hWnd">An IRWSWindow reference.</param>
   ''' <param name="index">Chart series index to set.</param>
   ''' <param name="points">Number of data points.</param>
   ''' <param name="YValue1">Array of 1st underlay data values to append or add.</param>
   ''' <param name="YValue2">Array of 2nd underlay data values to append or add.</param>
   ''' <param name="YValue3">Array of 3rd overlay data values to append or add.</param>
   ''' <param name="YValue4">Array of 4th overlay data values to append or add.</param>
   ''' <param name="XValue">Array of X category strings to set for new points.</param>
   ''' <returns>TRUE or FALSE indicates success or failure.</returns>
   Public Shared Function SetChartDataWithXCategory4(ByVal hWnd As ISalWindow, _
               ByVal index As Long, _
               ByVal points As Long, _
               ByVal YValue1 As SalNumericArray(Of SalDecimal), _
               ByVal YValue2 As SalNumericArray(Of SalDecimal), _
               ByVal YValue3 As SalNumericArray(Of SalDecimal), _
               ByVal YValue4 As SalNumericArray(Of SalDecimal), _
               ByVal XValue As SalArray(Of String)) As Boolean
      If (hWnd Is Nothing) Then
         SalTrace.WriteLine("SalQuickGraph", "SetChartDataWithXCategory4", "hWnd is null", TraceLevel.Warning)
         Return False
      End If
      If (Not TypeOf (hWnd) Is SalQuickGraph) Then
         SalTrace.WriteLine("SalQuickGraph", "SetChartDataWithXCategory4", "hWnd is not a QuickGraph", TraceLevel.Warning)
         Return False
      End If

      Dim YValue1Array As Double() = ToDoubleArray(YValue1)
      Dim YValue2Array As Double() = ToDoubleArray(YValue2)
      Dim YValue3Array As Double() = ToDoubleArray(YValue3)
      Dim YValue4Array As Double() = ToDoubleArray(YValue4)

      ' X stays as category text here. Only the four Y arrays become Double().
      Dim XValueArray As String() = ToStringArray(XValue)

      ' The same Y1 to Y4 ordering rule applies as in SetChartData4. The only difference is that X
      ' is a String() of categories.
      CType(hWnd, SalQuickGraph).__Graph.SetChartDataWithXCategory4(index, points, YValue1Array, YValue2Array, YValue3Array, YValue4Array, XValueArray)
      Return True
   End Function

   ''' <summary>Repaints the graph.</summary>
   ''' <returns>This function always returns TRUE.</returns>
   ''' <remarks>Call this function after setting the graph data.</remarks>
   Public Shared Function DrawChart(ByVal hWnd As ISalWindow) As Boolean
      If (hWnd Is Nothing) Then
         SalTrace.WriteLine("SalQuickGraph", "DrawChart", "hWnd is null", TraceLevel.Warning)
         Return False
      End If
      If (Not TypeOf (hWnd) Is SalQuickGraph) Then
         SalTrace.WriteLine("SalQuickGraph", "DrawChart", "hWnd is not a QuickGraph", TraceLevel.Warning)
         Return False
      End If

      ' The graph is repainted only when this is called. Setting data alone is not assumed to
      ' redraw it.
      CType(hWnd, SalQuickGraph).__Graph.DrawChart()
      Return True
   End Function

   ''' <summary>
   ''' Clears chart data and annotations.
   ''' </summary>
   ''' <param name="hWnd">An IRWSWindow object.</param>
   ''' <returns> TRUE or FALSE indicating success or failure.</returns>
   Public Shared Function ClearChart(ByVal hWnd As ISalWindow) As Boolean
      If (hWnd Is Nothing) Then
         SalTrace.WriteLine("SalQuickGraph", "ClearChart", "hWnd is null", TraceLevel.Warning)
         Return False
      End If
      If (Not TypeOf (hWnd) Is SalQuickGraph) Then
         SalTrace.WriteLine("SalQuickGraph", "ClearChart", "hWnd is not a QuickGraph", TraceLevel.Warning)
         Return False
      End If

      ' True is returned as soon as the call completes. The graph call gives back no result, so it
      ' cannot report a failure here.
      CType(hWnd, SalQuickGraph).__Graph.ClearChart()
      Return True
   End Function

   ''' <summary>
   ''' The SetChartZoomScroll function applies the specified zoom and scroll settings to the chart
   ''' </summary>
   ''' <param name="hWnd">An IRWSWindow object.</param>
   ''' <param name="threshold">An integer specifying the minimum number of datapoints that must be shown in the graph for the zoom feature to be active. The value can be any number from 0-N, where 0 disables the zoom feature.</param>
   ''' <param name="minZoomRange">A decimal specifying the minimum range in percent (0.1-100) that the user can select when zooming in on the graph. To change the value, use a float in the range 0.1 to 100. If the value is outside of this range, the value is changed to the default (30.0%).</param>
   ''' <param name="rangeStart">A decimal specifying the start of the range to be zoomed in as a percentage of the length of the x axis, starting the count from the left. Therefore, to zoom in on the final 30% of data of the x axis is shown (when zoomed in), this value would be set to 70. </param>
   ''' <param name="rangeEnd">A decimal specifying the end of the range to be zoomed in as a percentage of the length of the x axis. To zoom in on the last 30% of data of the x axis, this value would be set to 100. The value must be less than or equal to 100.</param>
   ''' <param name="mode">An integer indicating the zoom and scroll mode. The following values are supported: 0 (None), 1 (ReselectionZoom), 2 (DragZoom). In ReselectionZoom mode, the user can zoom in and out on the graph by repeatedly left-mouse-clicking or dragging a box and zooming in. In DragZoom mode, zooming in or out requires dragging the mouse pointer toward the upper right corner to zoom in or toward the lower left corner to zoom out. Zooming in this mode places the grid near the upper left corner of the graph.</param>
   ''' <returns> TRUE or FALSE indicating success or failure.</returns>
   Public Shared Function SetChartZoomScroll(ByVal hWnd As ISalWindow, _
               ByVal threshold As Long, _
               ByVal minZoomRange As SalDecimal, _
               ByVal rangeStart As SalDecimal, _
               ByVal rangeEnd As SalDecimal, _
               ByVal mode As Long) As Boolean
      If (hWnd Is Nothing) Then
         SalTrace.WriteLine("SalQuickGraph", "SetChartZoomScroll", "hWnd is null", TraceLevel.Warning)
         Return False
      End If
      If (Not TypeOf (hWnd) Is SalQuickGraph) Then
         SalTrace.WriteLine("SalQuickGraph", "SetChartZoomScroll", "hWnd is not a QuickGraph", TraceLevel.Warning)
         Return False
      End If

      ' No range check is done at this level. threshold, the three SalDecimal values and mode all
      ' reach the graph exactly as the caller gave them, so any clamping or defaulting happens
      ' there.
      CType(hWnd, SalQuickGraph).__Graph.SetChartZoomScroll(threshold, minZoomRange, rangeStart, rangeEnd, mode)
      Return True
   End Function

   ''' <summary>
   ''' Saves the current chart as a Graphics Interchange Format (GIF), Image File (JPG), Portable Network Graphics 
   ''' File (PNG), Tag Image File (TIF), or Microsoft XPS Document (XPS) file. 
   ''' </summary>
   ''' <param name="hWnd">An IRWSWindow object.</param>
   ''' <param name="fileName">A string specifying the filename and path to save the file to.</param>
   ''' <param name="type">The type of file to save the chart as. Specify 0 for GIF, 2 for JPG, 3 for PNG, 4 for TIF, or 5 for XPS.</param>
   ''' <returns>True if the chart was successfully saved; False if not.</returns>
   Public Shared Function SaveChartAs(ByVal hWnd As ISalWindow, _
               ByVal fileName As String, _
               ByVal type As Long) As Boolean
      If (hWnd Is Nothing) Then
         SalTrace.WriteLine("SalQuickGraph", "SaveChartAs", "hWnd is null", TraceLevel.Warning)
         Return False
      End If
      If (Not TypeOf (hWnd) Is SalQuickGraph) Then
         SalTrace.WriteLine("SalQuickGraph", "SaveChartAs", "hWnd is not a QuickGraph", TraceLevel.Warning)
         Return False
      End If

      ' Unlike most functions here, this one returns the graph's own result. A failed save, for
      ' example a bad path or an unsupported type code, reaches the caller as False instead of
      ' being hidden behind True.
      Return CType(hWnd, SalQuickGraph).__Graph.SaveChartAs(fileName, type)
   End Function

   ''' <summary>
   ''' Prints the current chart.
   ''' </summary>
   ''' <param name="hWnd">An IRWSWindow object.</param>
   ''' <returns>TRUE or FALSE indicating success or failure.</returns>
   Public Shared Function PrintChart(ByVal hWnd As ISalWindow) As Boolean
      If (hWnd Is Nothing) Then
         SalTrace.WriteLine("SalQuickGraph", "PrintChart", "hWnd is null", TraceLevel.Warning)
         Return False
      End If
      If (Not TypeOf (hWnd) Is SalQuickGraph) Then
         SalTrace.WriteLine("SalQuickGraph", "PrintChart", "hWnd is not a QuickGraph", TraceLevel.Warning)
         Return False
      End If

      ' True only confirms the handle. The graph's print call returns nothing that could be passed
      ' on.
      CType(hWnd, SalQuickGraph).__Graph.PrintChart()
      Return True
   End Function

   ''' <summary>
   ''' The DrawText function draws a text string on the chart area.
   ''' </summary>
   ''' <param name="hWnd">An IRWSWindow object.</param>
   ''' <param name="text">A string containing the text to add.</param>
   ''' <param name="left">An integer indicating the x- position of the upper left corner of the text string, in pixels.</param>
   ''' <param name="top">An integer indicating the y- position of the upper left corner of the text string, in pixels.</param>
   ''' <param name="color">A string containing the text color.</param>
   ''' <param name="family">A string containing the font family.</param>
   ''' <param name="size">A decimal specifying the font size, in points.</param>
   ''' <param name="style">An integer indicating the font style. Specifying 0 sets the style to normal, 1 to bold, 2 to italic, and 3 to bold italic.</param>
   ''' <param name="weight">An integer indicating the font weight.</param>
   ''' <returns>An integer representing the unique text ID, or -1 if the text string was not drawn.</returns>
   Public Shared Function DrawText(ByVal hWnd As ISalWindow, _
               ByVal text As String, _
               ByVal left As Long, _
               ByVal top As Long, _
               ByVal color As String, _
             ByVal family As String, _
             ByVal size As Decimal, _
             ByVal style As Long, _
             ByVal weight As Long) As Long
      ' The guard returns -1 instead of False because this function returns a Long text ID. That
      ' keeps the same "not drawn" value the caller would check for.
      If (hWnd Is Nothing) Then
         SalTrace.WriteLine("SalQuickGraph", "DrawText", "hWnd is null", TraceLevel.Warning)
         Return -1
      End If
      If (Not TypeOf (hWnd) Is SalQuickGraph) Then
         SalTrace.WriteLine("SalQuickGraph", "DrawText", "hWnd is not a QuickGraph", TraceLevel.Warning)
         Return -1
      End If

      ' Only size is converted to Double with CDbl. left, top, style and weight pass through as
      ' Long, and the ID comes straight from the graph.
      Return CType(hWnd, SalQuickGraph).__Graph.DrawText(text, left, top, color, family, CDbl(size), style, weight)
   End Function

   ''' <summary>
   ''' The MoveText function moves the location of a text annotation drawn by the DrawText function.
   ''' </summary>
   ''' <param name="hWnd">An IRWSWindow object.</param>
   ''' <param name="id">An integer containing the text annotation's unique identifier, as returned from DrawText.</param>
   ''' <param name="left">An integer specifying the new x- position of the annotation's upper left corner, in pixels.</param>
   ''' <param name="top">An integer specifying the new y- position of the annotation's upper left corner, in pixels.</param>
   ''' <returns>True if the text annotation was successfully moved; False if not. </returns>
   Public Shared Function MoveText(ByVal hWnd As ISalWindow, _
               ByVal id As Long, _
               ByVal left As Long, _
               ByVal top As Long) As Boolean
      If (hWnd Is Nothing) Then
         SalTrace.WriteLine("SalQuickGraph", "MoveText", "hWnd is null", TraceLevel.Warning)
         Return False
      End If
      If (Not TypeOf (hWnd) Is SalQuickGraph) Then
         SalTrace.WriteLine("SalQuickGraph", "MoveText", "hWnd is not a QuickGraph", TraceLevel.Warning)
         Return False
      End If

      ' The id is not validated here. True is returned whether or not a text with that id exists
      ' in the graph.
      CType(hWnd, SalQuickGraph).__Graph.MoveText(id, left, top)
      Return True
   End Function

   ''' <summary>
   ''' The RotateText function rotates the text drawn by the DrawText function.
   ''' </summary>
   ''' <param name="hWnd">An IRWSWindow object.</param>
   ''' <param name="id">An integer containing the text annotation's unique identifier, as returned from DrawText.</param>
   ''' <param name="angle">A decimal specifying the angle, in degrees, to rotate the text string.</param>
   ''' <returns>True if the text annotation was successfully rotated; False if not. </returns>
   Public Shared Function RotateText(ByVal hWnd As ISalWindow, _
               ByVal id As Long, _
               ByVal angle As Decimal) As Boolean
      If (hWnd Is Nothing) Then
         SalTrace.WriteLine("SalQuickGraph", "RotateText", "hWnd is null", TraceLevel.Warning)
         Return False
      End If
      If (Not TypeOf (hWnd) Is SalQuickGraph) Then
         SalTrace.WriteLine("SalQuickGraph", "RotateText", "hWnd is not a QuickGraph", TraceLevel.Warning)
         Return False
      End If

      ' angle is passed as Decimal without the CDbl conversion that DrawText applies to size.
      CType(hWnd, SalQuickGraph).__Graph.RotateText(id, angle)
      Return True
   End Function

   ''' <summary>
   ''' The RemoveText function removes the text drawn by the DrawText function.
   ''' </summary>
   ''' <param name="hWnd">An IRWSWindow object.</param>
   ''' <param name="id">An integer containing the text annotation's unique identifier, as returned from DrawText.</param>
   ''' <returns>True if the text annotation was successfully removed; False if not. </returns>
   Public Shared Function RemoveText(ByVal hWnd As ISalWindow, _
               ByVal id As Long) As Boolean
      If (hWnd Is Nothing) Then
         SalTrace.WriteLine("SalQuickGraph", "RemoveText", "hWnd is null", TraceLevel.Warning)
         Return False
      End If
      If (Not TypeOf (hWnd) Is SalQuickGraph) Then
         SalTrace.WriteLine("SalQuickGraph", "RemoveText", "hWnd is not a QuickGraph", TraceLevel.Warning)
         Return False
      End If

      ' As with MoveText, an unknown id still gives True at this level.
      CType(hWnd, SalQuickGraph).__Graph.RemoveText(id)
      Return True
   End Function

   ''' <summary>
   ''' The ShowText function shows or hides the text drawn by the DrawText function. 
   ''' </summary>
   ''' <param name="hWnd">An IRWSWindow object.</param>
   ''' <param name="id">An integer containing the text annotation's unique identifier, as returned from DrawText.</param>
   ''' <param name="bShow">A boolean value to show (True) or hide (False) the text.</param>
   ''' <returns>True if the text annotation was successfully shown or hidden; False if not. </returns>
   Public Shared Function ShowText(ByVal hWnd As ISalWindow, _
               ByVal id As Long, _
               ByVal bShow As Boolean) As Boolean
      If (hWnd Is Nothing) Then
         SalTrace.WriteLine("SalQuickGraph", "ShowText", "hWnd is null", TraceLevel.Warning)
         Return False
      End If
      If (Not TypeOf (hWnd) Is SalQuickGraph) Then
         SalTrace.WriteLine("SalQuickGraph", "ShowText", "hWnd is not a QuickGraph", TraceLevel.Warning)
         Return False
      End If

      CType(hWnd, SalQuickGraph).__Graph.ShowText(id, bShow)
      Return True
   End Function

   ''' <summary>
   ''' The SetMinMaxBarWidth function sets the minimum and maximum bar width.
   ''' </summary>
   ''' <param name="hWnd">An IRWSWindow object.</param>
   ''' <param name="min">An decimal specifying the minimum allowable width of the rectangular bars, expressed as a fraction of the total width available for a single column of points; default is .5 and the range is .1 to 1.</param>
   ''' <param name="max">An decimal specifying the maximum allowable width of the rectangular bars, expressed as a fraction of the total width available for a single column of points; default is 5 and the range is min to 5.</param>
   ''' <returns>True if the bar width was successfully set; False if not. </returns>
   Public Shared Function SetMinMaxBarWidth(ByVal hWnd As ISalWindow, _
               ByVal min As Decimal, _
               ByVal max As Decimal) As Boolean
      If (hWnd Is Nothing) Then
         SalTrace.WriteLine("SalQuickGraph", "SetMinMaxBarWidth", "hWnd is null", TraceLevel.Warning)
         Return False
      End If
      If (Not TypeOf (hWnd) Is SalQuickGraph) Then
         SalTrace.WriteLine("SalQuickGraph", "SetMinMaxBarWidth", "hWnd is not a QuickGraph", TraceLevel.Warning)
         Return False
      End If

      ' min and max are passed unchanged. The default and range rules described above are not
      ' enforced in this function.
      CType(hWnd, SalQuickGraph).__Graph.SetMinMaxBarWidth(min, max)
      Return True
   End Function

   ''' <summary>
   ''' SetChartSeriesEmptyPointBehavior specifies how the SalQuickGraph control should handle empty points.
   ''' </summary>
   ''' <param name="hWnd">An IRWSWindow object.</param>
   ''' <param name="index">An integer specifying the series index to which the method is applied.</param>
   ''' <param name="behavior">An integer specifying how the Chart handles empty points. Use 0 to ignore them, 1 to draw the connecting line without the empty point, or 2 to use the interpolated value. </param>
   ''' <returns>True if the empty point behavior was successfully set; False if not. </returns>
   Public Shared Function SetChartSeriesEmptyPointBehavior(ByVal hWnd As ISalWindow, _
               ByVal index As Long, _
               ByVal behavior As Long) As Boolean
      If (hWnd Is Nothing) Then
         SalTrace.WriteLine("SalQuickGraph", "SetChartSeriesEmptyPointBehavior", "hWnd is null", TraceLevel.Warning)
         Return False
      End If
      If (Not TypeOf (hWnd) Is SalQuickGraph) Then
         SalTrace.WriteLine("SalQuickGraph", "SetChartSeriesEmptyPointBehavior", "hWnd is not a QuickGraph", TraceLevel.Warning)
         Return False
      End If

      ' behavior is passed through as a raw Long code. It is not mapped to an enum here.
      CType(hWnd, SalQuickGraph).__Graph.SetChartSeriesEmptyPointBehavior(index, behavior)
      Return True
   End Function

   ''' <summary>
   ''' SetChartSampling specifies the maximum number of datapoints allowed using sampling.
   ''' </summary>
   ''' <param name="hWnd">An IRWSWindow object.</param>
   ''' <param name="threshold">An integer specifying the maximum number of datapoints that are displayed at once; value must be between 1 and 10000.</param>
   ''' <param name="func">An integer specifying whether to include (1) or ignore (0) the data functions. When initialized with variable names instead of actual data, SQG extends the data names with additional data functions by default.</param>
   ''' <returns>True if the sampling points were successfully set; False if not. </returns>
   Public Shared Function SetChartSampling(ByVal hWnd As ISalWindow, _
               ByVal threshold As Long, _
               ByVal func As Long) As Boolean
      If (hWnd Is Nothing) Then
         SalTrace.WriteLine("SalQuickGraph", "SetChartSampling", "hWnd is null", TraceLevel.Warning)
         Return False
      End If
      If (Not TypeOf (hWnd) Is SalQuickGraph) Then
         SalTrace.WriteLine("SalQuickGraph", "SetChartSampling", "hWnd is not a QuickGraph", TraceLevel.Warning)
         Return False
      End If

      ' threshold is not checked against the documented 1 to 10000 range at this level.
      CType(hWnd, SalQuickGraph).__Graph.SetChartSampling(threshold, func)
      Return True
   End Function

   ''' <summary>
   ''' SetChartSeriesUnderPointMark specifies point mark shapes in the series that are below the specified value.
   ''' </summary>
   ''' <param name="hWnd">An IRWSWindow object.</param>
   ''' <param name="index">An integer specifying the series index to which the method is applied.</param>
   ''' <param name="lower">A decimal specifying the minimum value that activates the point mark to change.</param>
   ''' <param name="shape">An integer specifying the point mark shape. (0:None, 1:Cross, 2:Ellipse, 3:Plus, 4:Rectangle, 5:Star6, 6:Star8, 7:Triangle)</param>
   ''' <param name="color">A string containing the point mark fill color.</param>
   ''' <returns>True if the under-point mark was successfully set; False if not. </returns>
   Public Shared Function SetChartSeriesUnderPointMark(ByVal hWnd As ISalWindow, _
               ByVal index As Long, _
               ByVal lower As Decimal, _
               ByVal shape As Long, _
               ByVal color As String) As Boolean
      If (hWnd Is Nothing) Then
         SalTrace.WriteLine("SalQuickGraph", "SetChartSeriesUnderPointMark", "hWnd is null", TraceLevel.Warning)
         Return False
      End If
      If (Not TypeOf (hWnd) Is SalQuickGraph) Then
         SalTrace.WriteLine("SalQuickGraph", "SetChartSeriesUnderPointMark", "hWnd is not a QuickGraph", TraceLevel.Warning)
         Return False
      End If

      ' lower, shape and color pass straight to the graph. shape stays a raw Long code.
      CType(hWnd, SalQuickGraph).__Graph.SetChartSeriesUnderPointMark(index, lower, shape, color)
      Return True
   End Function

   ''' <summary>
   ''' SetChartSeriesOverPointMark specifies point mark shapes in the series that are above the specified value.
   ''' </summary>
   ''' <param name="hWnd">An IRWSWindow object.</param>
   ''' <param name="index">An integer specifying the series index to which the method is applied.</param>
   ''' <param name="upper">A decimal specifying the maximum value that activates the point mark to change.</param>
   ''' <param name="shape">An integer specifying the point mark shape. (0:None, 1:Cross, 2:Ellipse, 3:Plus, 4:Rectangle, 5:Star6, 6:Star8, 7:Triangle)</param>
   ''' <param name="color">A string containing the point mark fill color.</param>
   ''' <returns>True if the over-point mark was successfully set; False if not. </returns>
   Public Shared Function SetChartSeriesOverPointMark(ByVal hWnd As ISalWindow, _
               ByVal index As Long, _
               ByVal upper As Decimal, _
               ByVal shape As Long, _
               ByVal color As String) As Boolean
      If (hWnd Is Nothing) Then
         SalTrace.WriteLine("SalQuickGraph", "SetChartSeriesOverPointMark", "hWnd is null", TraceLevel.Warning)
         Return False
      End If
      If (Not TypeOf (hWnd) Is SalQuickGraph) Then
         SalTrace.WriteLine("SalQuickGraph", "SetChartSeriesOverPointMark", "hWnd is not a QuickGraph", TraceLevel.Warning)
         Return False
      End If

      ' This mirrors SetChartSeriesUnderPointMark, with upper taking the place of lower.
      CType(hWnd, SalQuickGraph).__Graph.SetChartSeriesOverPointMark(index, upper, shape, color)
      Return True
   End Function

   ''' <summary>
   ''' AddChartArea adds the specified area to the chart.
   ''' </summary>
   ''' <param name="hWnd">An IRWSWindow object.</param>
   ''' <param name="X">An long value specifying the x-coordinate of the chart area, in dialog box units.</param>
   ''' <param name="Y">An long value specifying the y-coordinate of the chart area, in dialog box units.</param>
   ''' <param name="width">An decimal value specifying the width of the chart area, in dialog box units.</param>
   ''' <param name="height">An decimal value specifying the height of the chart area, in dialog box units.</param>
   ''' <returns>An integer representing the chart area index, or -1 if it could not be added.</returns>
   Public Shared Function AddChartArea(ByVal hWnd As ISalWindow, _
               ByVal X As Long, _
               ByVal Y As Long, _
               ByVal width As Decimal, _
               ByVal height As Decimal) As Long
      If (hWnd Is Nothing) Then
         SalTrace.WriteLine("SalQuickGraph", "AddChartArea", "hWnd is null", TraceLevel.Warning)
         Return -1
      End If
      If (Not TypeOf (hWnd) Is SalQuickGraph) Then
         SalTrace.WriteLine("SalQuickGraph", "AddChartArea", "hWnd is not a QuickGraph", TraceLevel.Warning)
         Return -1
      End If

      ' The parent form is read once so that all four conversions use the same form.
      With CType(hWnd, SalQuickGraph)
         Dim parent As ISalParentWindow = .ParentForm
         ' Inputs arrive in form units and the graph works in pixels, so each value is converted
         ' first. X and width pass False, while Y and height pass True. Swapping a flag would
         ' scale that value along the wrong direction.
         Return .__Graph.AddChartArea( _
                  SalWindows.FormUnitsToPixels(X, False, parent), _
                  SalWindows.FormUnitsToPixels(Y, True, parent), _
                  SalWindows.FormUnitsToPixels(width, False, parent), _
                  SalWindows.FormUnitsToPixels(height, True, parent))
      End With
   End Function

   ''' <summary>
   ''' AddStackedChartArea adds the specified area to the chart.
   ''' </summary>
   ''' <param name="hWnd">An IRWSWindow object.</param>
   ''' <param name="height">An decimal value specifying the height of the chart area, in dialog box units.</param>
   ''' <returns>An integer representing the chart area index, or -1 if it could not be added.</returns>
   Public Shared Function AddStackedChartArea(ByVal hWnd As ISalWindow, _
               ByVal height As Decimal) As Long
      If (hWnd Is Nothing) Then
         SalTrace.WriteLine("SalQuickGraph", "AddStackedChartArea", "hWnd is null", TraceLevel.Warning)
         Return -1
      End If
      If (Not TypeOf (hWnd) Is SalQuickGraph) Then
         SalTrace.WriteLine("SalQuickGraph", "AddStackedChartArea", "hWnd is not a QuickGraph", TraceLevel.Warning)
         Return -1
      End If

      With CType(hWnd, SalQuickGraph)
         ' Only a height is given, so only the True (vertical) conversion is needed. The result is
         ' the graph's own index, or whatever value it returns on failure.
         Return .__Graph.AddStackedChartArea(SalWindows.FormUnitsToPixels(height, True, .ParentForm))
      End With
   End Function

   ''' <summary>
   ''' The SetCurrentChartArea function sets the chart area with the specified index as the current chart
   ''' </summary>
   ''' <param name="hWnd">An IRWSWindow object.</param>
   ''' <param name="index">An integer specifying the chart area index.</param>
   ''' <returns>True if the current chart area was successfully changed; False if not. </returns>
   Public Shared Function SetCurrentChartArea(ByVal hWnd As ISalWindow, _
               ByVal index As Long) As Boolean
      If (hWnd Is Nothing) Then
         SalTrace.WriteLine("SalQuickGraph", "SetCurrentChartArea", "hWnd is null", TraceLevel.Warning)
         Return False
      End If
      If (Not TypeOf (hWnd) Is SalQuickGraph) Then
         SalTrace.WriteLine("SalQuickGraph", "SetCurrentChartArea", "hWnd is not a QuickGraph", TraceLevel.Warning)
         Return False
      End If

      ' The graph's Boolean is returned directly. An out-of-range index therefore shows up as the
      ' graph's answer, not as a blanket True.
      Return CType(hWnd, SalQuickGraph).__Graph.SetCurrentChartArea(index)
   End Function
#End Region

   End Class

   ''' <summary>
   ''' This is the Chart subclass that does the drawing for a SalQuickGraph. It forwards clicks to
   ''' the owning control and can load its DataTable from a grid field on the containing form,
   ''' looked up by name.
   ''' </summary>
   Public Class SalInternalQuickGraph
      Inherits Chart

      ''' <summary>
      ''' This holds the name last assigned to DataSource. It keeps that value even when the lookup
      ''' in the setter finds no matching field.
      ''' </summary>
      Private m_dataSource As String

      Sub New(ByVal graph As SalQuickGraph)
         ' The owning SalQuickGraph is handed to the base Chart. OnChartClicked casts myParent
         ' back to SalQuickGraph, so a different owner type would make that CType throw.
         MyBase.New(graph)
      End Sub

      Public Overrides Sub OnClick(ByVal args As System.EventArgs)
         ' The base handling runs first and then the click is forwarded. This way the outer
         ' SalQuickGraph sees the same event as the inner chart.
         MyBase.OnClick(args)
         myParent.OnClick(args)
      End Sub

      Public Overrides Sub OnChartClicked(ByVal item As Integer, ByVal index As Integer)
         ' The message value packs index into the high 16 bits and item into the low 16 bits. For
         ' example, index 2 and item 5 give (2 << 16) Or 5 = 131077. Both parts can be separated
         ' again only while item stays within 0 to 65535.
         SalWindows.SendMsg(CType(myParent, SalQuickGraph), 1026, Nothing, (index << 16) Or item)
      End Sub

      Public Property DataSource() As String
         Get
            Return m_dataSource
         End Get
         Set(ByVal value As String)
            ' The name is stored before the lookup. An invalid name is still kept and returned by
            ' the getter.
            m_dataSource = value
            ' Need to look for this field name in our parent
            Dim parent As Elmerio.TD.Runtime.Wpf.Emulation.Form = Elmerio.TD.Runtime.Wpf.Emulation.Form.FindForm(Me)
            ' Type.GetField(String) without binding flags finds only public fields, and it matches
            ' the name with case sensitivity. The grid must therefore be a public field of the
            ' form class with exactly this name. A Nothing value makes GetField throw
            ' ArgumentNullException.
            Dim field As Reflection.FieldInfo = parent.GetType().GetField(value)
            If field Is Nothing Then
               ' An unknown name only writes a trace warning. The DataTable already in place is
               ' left unchanged.
               SalTrace.WriteLine("SalQuickGraph", "DataSource", "Invalid data source", TraceLevel.Warning)
            Else
               Dim val As Object = field.GetValue(parent)
               ' A child grid exposes its DataTable directly, while a top-level grid exposes it
               ' through TopLevelGrid. A field of any other type fails the CType on the Else
               ' branch with InvalidCastException.
               If TypeOf val Is SalChildGrid Then
                  DataTable = CType(val, SalChildGrid).DataTable
               Else
                  DataTable = CType(val, SalTopLevelGrid).TopLevelGrid.DataTable
               End If
            End If
         End Set
      End Property
   End Class
End Namespace
