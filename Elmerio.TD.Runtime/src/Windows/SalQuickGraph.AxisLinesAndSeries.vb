' Shared entry points let a caller holding only an ISalWindow handle restyle a quick graph's axes,
' background and animation, add custom lines, marked zones and data series, and load point data.
' Every public function follows one pattern. A Nothing handle, or one that is not a SalQuickGraph,
' is rejected with a Warning trace and a failure value: False, or -1 for the functions returning
' Long. Otherwise the handle is cast and the call is forwarded to the instance's __Graph member.
' On the way, Long arguments are narrowed with CInt, SalDecimal and Decimal values become Double,
' and SAL arrays are copied into plain .NET arrays by the two private converters.
#Region "Imports"

Imports System
Imports System.Xml.XPath
Imports System.Windows.Forms
Imports System.Drawing

Imports Elmerio.TD.Wpf.Common
Imports Elmerio.TD.Runtime.SysTypeUtils
Imports Elmerio.TD.Runtime.SysGlobal
Imports Elmerio.TD.Runtime.SystemApi.SysAPI
Imports Elmerio.TD.Runtime.WindowsApi.Win32
Imports Elmerio.TD.Runtime.Wpf.Emulation
Imports Elmerio.TD.Runtime.SysControls
Imports Elmerio.TD.Runtime.SalSystem
Imports System.Windows
Imports Elmerio.TD.Runtime.Windows.ApplicationData
Imports System.Drawing.Design
Imports Telerik.Windows.Controls.Charting
Imports Telerik.Windows.Controls
Imports System.Windows.Controls
Imports Elmerio.TD.Runtime.Windows.FormData
Imports System.Windows.Media
Imports Elmerio.TD.Runtime.WindowsWinFormsIntegration
Imports System.Windows.Markup
Imports System.Windows.Media.Media3D
Imports Telerik.Windows.Media
Imports Telerik.Windows.Controls.Charting.Utilities
Imports Telerik.Windows.Controls.Charting.Primitives
Imports System.Windows.Interop
Imports Elmerio.TD.Runtime.Windows.Automation
Imports System.Windows.Media.Effects
Imports System.Windows.Media.Animation
Imports System.Web.Services.Description
Imports System.ServiceModel.Description
Imports System.Web.Services.Protocols

#End Region

Namespace Windows

    Partial Public Class SalQuickGraph
        Inherits Elmerio.TD.Runtime.Wpf.Emulation.Panel
        Implements ISalControl, ISalDragDrop, Elmerio.TD.Runtime.Wpf.Emulation.IDockingControl

#Region "StaticHelperMembers"

#Region "Added manual"

        ''' <summary>
        ''' Shows or hides the X-axis grid lines. It returns True once the forwarded call finishes,
        ''' so True only means the handle was accepted. Any exception raised inside __Graph reaches
        ''' the caller rather than becoming False.
        ''' </summary>
        Public Shared Function SetChartAxisXGridLineVisibility(ByVal hWnd As ISalWindow, ByVal bVisible As Boolean) As Boolean

            ' The null test runs before the type test so that a missing handle gets its own trace
            ' text. TypeOf on Nothing is also False, so without this check a missing handle would
            ' be logged with the "not a QuickGraph" message instead.
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisXGridLineVisibility", "hWnd is null", TraceLevel.Warning)
                Return False
            End If
            If Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisXGridLineVisibility", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            ' This implicit narrowing from ISalWindow to SalQuickGraph succeeds only because of
            ' the TypeOf test above. If that test were removed, another window type would raise
            ' InvalidCastException here instead of returning False.
            Dim graph As SalQuickGraph = hWnd
            graph.__Graph.SetChartAxisXGridLineVisibility(bVisible)
            Return True

        End Function

        ''' <summary>
        ''' Y-axis counterpart of SetChartAxisXGridLineVisibility, with the same handle checks and
        ''' return values.
        ''' </summary>
        Public Shared Function SetChartAxisYGridLineVisibility(ByVal hWnd As ISalWindow, ByVal bVisible As Boolean) As Boolean

            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisYGridLineVisibility", "hWnd is null", TraceLevel.Warning)
                Return False
            End If
            If Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisYGridLineVisibility", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            Dim graph As SalQuickGraph = hWnd
            graph.__Graph.SetChartAxisYGridLineVisibility(bVisible)
            Return True

        End Function

        ''' <summary>
        ''' Shows or hides the X-axis strip lines, using the same guard pattern. It returns False on
        ''' a rejected handle and True after forwarding.
        ''' </summary>
        Public Shared Function SetChartAxisXStripLineVisibility(ByVal hWnd As ISalWindow, ByVal bVisible As Boolean) As Boolean

            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisXStripLineVisibility", "hWnd is null", TraceLevel.Warning)
                Return False
            End If
            If Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisXStripLineVisibility", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            Dim graph As SalQuickGraph = hWnd
            graph.__Graph.SetChartAxisXStripLineVisibility(bVisible)
            Return True

        End Function

        ''' <summary>
        ''' Y-axis counterpart of SetChartAxisXStripLineVisibility, with identical checks and
        ''' results.
        ''' </summary>
        Public Shared Function SetChartAxisYStripLineVisibility(ByVal hWnd As ISalWindow, ByVal bVisible As Boolean) As Boolean

            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisYStripLineVisibility", "hWnd is null", TraceLevel.Warning)
                Return False
            End If
            If Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisYStripLineVisibility", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            Dim graph As SalQuickGraph = hWnd
            graph.__Graph.SetChartAxisYStripLineVisibility(bVisible)
            Return True

        End Function

        ''' <summary>
        ''' Applies a colour, line style and thickness to the X-axis grid lines. The colour string
        ''' is passed through without being parsed here. Style and thickness arrive as Long and are
        ''' narrowed with CInt, so a value outside the Int32 range, such as 2147483648, throws
        ''' OverflowException rather than returning False.
        ''' </summary>
        Public Shared Function SetChartAxisXGridLineStyle(ByVal hWnd As ISalWindow, ByVal color As String, ByVal style As Long, ByVal thickness As Long) As Boolean
   
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisXGridLineStyle", "hWnd is null", TraceLevel.Warning)
                Return False
            End If
            If Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisXGridLineStyle", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            Dim graph As SalQuickGraph = hWnd
            graph.__Graph.SetChartAxisXGridLineStyle(color, CInt(style), CInt(thickness))
            Return True

        End Function

        ''' <summary>
        ''' Same as SetChartAxisXGridLineStyle but for the Y-axis grid lines, with the same CInt
        ''' narrowing of style and thickness.
        ''' </summary>
        Public Shared Function SetChartAxisYGridLineStyle(ByVal hWnd As ISalWindow, ByVal color As String, ByVal style As Long, ByVal thickness As Long) As Boolean
 
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisYGridLineStyle", "hWnd is null", TraceLevel.Warning)
                Return False
            End If
            If Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisYGridLineStyle", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            Dim graph As SalQuickGraph = hWnd
            graph.__Graph.SetChartAxisYGridLineStyle(color, CInt(style), CInt(thickness))

            Return True

        End Function

        ''' <summary>
        ''' Styles the X-axis line itself rather than its grid lines. It takes the same colour,
        ''' style and thickness arguments and narrows them the same way as the grid-line setters.
        ''' </summary>
        Public Shared Function SetChartAxisXAxisLineStyle(ByVal hWnd As ISalWindow, ByVal color As String, ByVal style As Long, ByVal thickness As Long) As Boolean
  
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisXAxisLineStyle", "hWnd is null", TraceLevel.Warning)
                Return False
            End If
            If Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisXAxisLineStyle", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            Dim graph As SalQuickGraph = hWnd
            graph.__Graph.SetChartAxisXAxisLineStyle(color, CInt(style), CInt(thickness))
            Return True

        End Function

        ''' <summary>
        ''' Y-axis counterpart of SetChartAxisXAxisLineStyle.
        ''' </summary>
        Public Shared Function SetChartAxisYAxisLineStyle(ByVal hWnd As ISalWindow, ByVal color As String, ByVal style As Long, ByVal thickness As Long) As Boolean
 
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisYAxisLineStyle", "hWnd is null", TraceLevel.Warning)
                Return False
            End If
            If Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisYAxisLineStyle", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            Dim graph As SalQuickGraph = hWnd
            graph.__Graph.SetChartAxisYAxisLineStyle(color, CInt(style), CInt(thickness))
            Return True

        End Function

        ''' <summary>
        ''' Hands the X-axis label format string to __Graph unchanged. Nothing at this level checks
        ''' that the format is valid, so a bad format can only surface from the forwarded call.
        ''' </summary>
        Public Shared Function SetChartAxisXLabelFormat(ByVal hWnd As ISalWindow, ByVal format As String) As Boolean
 
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisXLabelFormat", "hWnd is null", TraceLevel.Warning)
                Return False
            End If
            If Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisXLabelFormat", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            ' The local is spelled Graph here, while other functions use graph. VB names are not
            ' case-sensitive, so this is the same checked cast, and it does not clash with the
            ' __Graph member.
            Dim Graph As SalQuickGraph = hWnd
            Graph.__Graph.SetChartAxisXLabelFormat(format)
            Return True

        End Function

        ''' <summary>
        ''' Y-axis counterpart of SetChartAxisXLabelFormat; the format string is forwarded
        ''' untouched.
        ''' </summary>
        Public Shared Function SetChartAxisYLabelFormat(ByVal hWnd As ISalWindow, ByVal format As String) As Boolean
 
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisYLabelFormat", "hWnd is null", TraceLevel.Warning)
                Return False
            End If
            If Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisYLabelFormat", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            Dim Graph As SalQuickGraph = hWnd
            Graph.__Graph.SetChartAxisYLabelFormat(format)
            Return True

        End Function

        ''' <summary>
        ''' Asks for a logarithmic Y axis with the given base, narrowed to Integer. This function
        ''' accepts any base, including 0, 1 or a negative number, and what such a base does is
        ''' decided inside __Graph.
        ''' </summary>
        Public Shared Function SetChartAxisYLogarithm(ByVal hWnd As ISalWindow, ByVal baseNum As Long) As Boolean
  
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisYLogarithm", "hWnd is null", TraceLevel.Warning)
                Return False
            End If
            If Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisYLogarithm", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            Dim graph As SalQuickGraph = hWnd
            graph.__Graph.SetChartAxisYLogarithm(CInt(baseNum))
            Return True

        End Function

        ''' <summary>
        ''' Sets the width reserved for Y-axis labels. The width is given in form units and turned
        ''' into pixels by SalWindows.FormUnitsToPixels, with the graph's ParentForm as the
        ''' reference form, before it is forwarded.
        ''' </summary>
        Public Shared Function SetChartAxisYLabelWidth(ByVal hWnd As ISalWindow, ByVal width As Decimal) As Boolean

            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisYLabelWidth", "hWnd is null", TraceLevel.Warning)
                Return False
            End If
            If Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartAxisYLabelWidth", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            Dim Graph As SalQuickGraph = hWnd
            ' ParentForm is read from the cast graph, so this conversion can only happen after the
            ' type check. If the conversion returns a fractional value, CInt rounds it to the
            ' nearest whole pixel with halves going to the even neighbour, so 12.5 becomes 12 and
            ' 13.5 becomes 14.
            Graph.__Graph.SetChartAxisYLabelWidth(CInt(SalWindows.FormUnitsToPixels(width, False, Graph.ParentForm)))
            Return True

        End Function

        ''' <summary>
        ''' Forwards a background colour string for the chart as given, with no parsing or checking
        ''' in this function.
        ''' </summary>
        Public Shared Function SetChartBackground(ByVal hWnd As ISalWindow, ByVal color As String) As Boolean

            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartBackground", "hWnd is null", TraceLevel.Warning)
                Return False
            End If
            If Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartBackground", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            Dim graph As SalQuickGraph = hWnd
            graph.__Graph.SetChartBackground(color)
            Return True

        End Function

        ''' <summary>
        ''' Turns chart animations on or off through __Graph. It returns True whenever the handle is
        ''' accepted and the call returns.
        ''' </summary>
        Public Shared Function SetChartEnableAnimations(ByVal hWnd As ISalWindow, ByVal bEnable As Boolean) As Boolean
 
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartEnableAnimations", "hWnd is null", TraceLevel.Warning)
                Return False
            End If
            If Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartEnableAnimations", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            Dim graph As SalQuickGraph = hWnd
            graph.__Graph.SetChartEnableAnimations(bEnable)

            Return True

        End Function

        ''' <summary>
        ''' Adds a custom line at the given X-axis value and returns whatever the forwarded call
        ''' returns, or -1 when the handle is rejected. The value goes from SalDecimal to Decimal
        ''' through CDec and then to Double. Digits beyond Double precision are therefore rounded
        ''' away; a 28-digit decimal keeps only about 15 to 17 significant digits.
        ''' </summary>
        Public Shared Function AddCustomXLineToChart(ByVal hWnd As ISalWindow, ByVal value As SalDecimal, ByVal color As String, ByVal style As Long, ByVal thickness As Long) As Long
 
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "AddCustomXLineToChart", "hWnd is null", TraceLevel.Warning)
                Return -1
            End If
            If Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "AddCustomXLineToChart", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return -1
            End If

            Dim graph As SalQuickGraph = hWnd
            Return graph.__Graph.AddCustomXLineToChart(Convert.ToDouble(CDec(value)), color, CInt(style), CInt(thickness))

        End Function

        ''' <summary>
        ''' Y-axis counterpart of AddCustomXLineToChart, with the same conversion chain for the
        ''' value and the same -1 result for a rejected handle.
        ''' </summary>
        Public Shared Function AddCustomYLineToChart(ByVal hWnd As ISalWindow, ByVal value As SalDecimal, ByVal color As String, ByVal style As Long, ByVal thickness As Long) As Long

            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "AddCustomYLineToChart", "hWnd is null", TraceLevel.Warning)
                Return -1
            End If
            If Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "AddCustomYLineToChart", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return -1
            End If

            Dim graph As SalQuickGraph = hWnd
            Return graph.__Graph.AddCustomYLineToChart(Convert.ToDouble(CDec(value)), color, CInt(style), CInt(thickness))

        End Function

        ''' <summary>
        ''' Sets the label text and font (family, size, style, weight) of the custom line picked by
        ''' index. The size is a Decimal widened to Double. Index, style and weight are narrowed
        ''' with CInt, so they throw OverflowException outside the Int32 range.
        ''' </summary>
        Public Shared Function SetCustomLineLabel(ByVal hWnd As ISalWindow, ByVal index As Long, ByVal text As String, ByVal family As String, ByVal size As Decimal, ByVal style As Long, ByVal weight As Long) As Boolean
    
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetCustomLineLabel", "hWnd is null", TraceLevel.Warning)
                Return False
            End If
            If Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetCustomLineLabel", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            Dim graph As SalQuickGraph = hWnd
            graph.__Graph.SetCustomLineLabel(CInt(index), text, family, Convert.ToDouble(size), CInt(style), CInt(weight))

            Return True

        End Function

        ''' <summary>
        ''' Shades a rectangle bounded by startY to endY and startX to endX. The Y bounds come
        ''' before the X bounds in both this parameter list and the forwarded call, so reordering
        ''' only one side would mark a different area. Nothing here checks that a start bound lies
        ''' below its end bound.
        ''' </summary>
        Public Shared Function AddMarkedZoneToChart(ByVal hWnd As ISalWindow, ByVal startY As SalDecimal, ByVal endY As SalDecimal, ByVal startX As SalDecimal, ByVal endX As SalDecimal, ByVal color As String) As Boolean
     
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "AddMarkedZoneToChart", "hWnd is null", TraceLevel.Warning)
                Return False
            End If
            If Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "AddMarkedZoneToChart", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            Dim graph As SalQuickGraph = hWnd
            ' Each bound is converted on its own from SalDecimal to Decimal to Double, so each may
            ' lose precision independently of the others.
            graph.__Graph.AddMarkedZoneToChart(Convert.ToDouble(CDec(startY)), Convert.ToDouble(CDec(endY)), _
                                               Convert.ToDouble(CDec(startX)), Convert.ToDouble(CDec(endX)), color)

            Return True

        End Function

        ''' <summary>
        ''' Forwards a request to clear annotations. It returns True whenever the handle is accepted
        ''' and the call returns.
        ''' </summary>
        Public Shared Function ClearAnnotations(ByVal hWnd As ISalWindow) As Boolean
        
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "ClearAnnotations", "hWnd is null", TraceLevel.Warning)
                Return False
            End If
            If Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "ClearAnnotations", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            Dim graph As SalQuickGraph = hWnd
            graph.__Graph.ClearAnnotations()

            Return True

        End Function

        ''' <summary>
        ''' Forwards a request to clear the chart's data series, with the same True/False result
        ''' rules as the other setters.
        ''' </summary>
        Public Shared Function ClearDataSeries(ByVal hWnd As ISalWindow) As Boolean

            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "ClearDataSeries", "hWnd is null", TraceLevel.Warning)
                Return False
            End If
            If Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "ClearDataSeries", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            Dim graph As SalQuickGraph = hWnd
            graph.__Graph.ClearDataSeries()

            Return True

        End Function

        ''' <summary>
        ''' Adds a series of the given numeric type code, narrowed with CInt. It returns the
        ''' forwarded result, or -1 on a rejected handle.
        ''' </summary>
        Public Shared Function AddDataSeriesToChart(ByVal hWnd As ISalWindow, ByVal type As Long) As Long

            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "AddDataSeriesToChart", "hWnd is null", TraceLevel.Warning)
                Return -1
            End If
            If Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "AddDataSeriesToChart", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return -1
            End If

            Dim Graph As SalQuickGraph = hWnd
            Return Graph.__Graph.AddDataSeriesToChart(CInt(type))

        End Function

        ''' <summary>
        ''' Like AddDataSeriesToChart, but also forwards a group name that the stacked series is
        ''' added under. The group name is passed through unchanged.
        ''' </summary>
        Public Shared Function AddStackedSeriesToChart(ByVal hWnd As ISalWindow, ByVal type As Long, ByVal groupName As String) As Long

            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "AddStackedSeriesToChart", "hWnd is null", TraceLevel.Warning)
                Return -1
            End If
            If Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "AddStackedSeriesToChart", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return -1
            End If

            Dim Graph As SalQuickGraph = hWnd
            Return Graph.__Graph.AddStackedSeriesToChart(CInt(type), groupName)

        End Function

        ''' <summary>
        ''' Extended series creation. Only the type is narrowed. The legend text, label and tooltip
        ''' switches with their format strings, the shared-Y-axis flag and the group name are
        ''' forwarded unchanged and in the same order, so parameter order here must match the inner
        ''' signature.
        ''' </summary>
        Public Shared Function AddDataSeriesToChartEx(ByVal hWnd As ISalWindow, ByVal type As Long, ByVal legend As String, ByVal bShowLabel As Boolean, ByVal labelFormat As String, ByVal bShowTooltip As Boolean, ByVal tooltipFormat As String, ByVal bShareAxisY As Boolean, ByVal groupName As String) As Long

            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "AddDataSeriesToChartEx", "hWnd is null", TraceLevel.Warning)
                Return -1
            End If
            If Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "AddDataSeriesToChartEx", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return -1
            End If

            Dim graph As SalQuickGraph = hWnd
            Return graph.__Graph.AddDataSeriesToChartEx(CInt(type), legend, bShowLabel, labelFormat, bShowTooltip, tooltipFormat, bShareAxisY, groupName)

        End Function

        ''' <summary>
        ''' Shows or hides point markers on the series at index and selects the marker kind by a
        ''' numeric code. Index and marker are narrowed with CInt.
        ''' </summary>
        Public Shared Function SetChartSeriesPointMarker(ByVal hWnd As ISalWindow, ByVal index As Long, ByVal bShowMarker As Boolean, ByVal marker As Long) As Boolean

            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartSeriesPointMarker", "hWnd is null", TraceLevel.Warning)
                Return False
            End If
            If Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartSeriesPointMarker", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            Dim graph As SalQuickGraph = hWnd
            graph.__Graph.SetChartSeriesPointMarker(CInt(index), bShowMarker, CInt(marker))

            Return True

        End Function

        ''' <summary>
        ''' Sets the colour string of the series at index. The index is narrowed with CInt, and the
        ''' colour passes through untouched.
        ''' </summary>
        Public Shared Function SetChartSeriesColor(ByVal hWnd As ISalWindow, ByVal index As Long, ByVal color As String) As Boolean

            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartSeriesColor", "hWnd is null", TraceLevel.Warning)
                Return False
            End If
            If Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartSeriesColor", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            Dim graph As SalQuickGraph = hWnd
            graph.__Graph.SetChartSeriesColor(CInt(index), color)

            Return True

        End Function

        ''' <summary>
        ''' Sets the statistic-line code for the series at index. Both numbers are narrowed with
        ''' CInt before forwarding.
        ''' </summary>
        Public Shared Function SetChartSeriesStatLines(ByVal hWnd As ISalWindow, ByVal index As Long, ByVal statLine As Long) As Boolean

            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartSeriesStatLines", "hWnd is null", TraceLevel.Warning)
                Return False
            End If
            If Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartSeriesStatLines", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            Dim graph As SalQuickGraph = hWnd
            graph.__Graph.SetChartSeriesStatLines(CInt(index), CInt(statLine))

            Return True

        End Function

        ''' <summary>
        ''' Styles one statistic line of one series, chosen by index and statLine. It applies the
        ''' same colour, style and thickness arguments as the axis-line setters.
        ''' </summary>
        Public Shared Function SetChartStatLineStyle(ByVal hWnd As ISalWindow, ByVal index As Long, ByVal statLine As Long, ByVal color As String, ByVal style As Long, ByVal thickness As Long) As Boolean

            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartStatLineStyle", "hWnd is null", TraceLevel.Warning)
                Return False
            End If
            If Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartStatLineStyle", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            Dim graph As SalQuickGraph = hWnd
            graph.__Graph.SetChartStatLineStyle(CInt(index), CInt(statLine), color, CInt(style), CInt(thickness))

            Return True

        End Function

        ''' <summary>
        ''' Sets the label colour and font of one statistic line of one series. The size goes from
        ''' Decimal to Double, and the other numbers are narrowed with CInt.
        ''' </summary>
        Public Shared Function SetChartStatLineLabel(ByVal hWnd As ISalWindow, ByVal index As Long, ByVal statLine As Long, ByVal color As String, ByVal family As String, ByVal size As Decimal, ByVal style As Long, ByVal weight As Long) As Boolean

            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartStatLineLabel", "hWnd is null", TraceLevel.Warning)
                Return False
            End If
            If Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartStatLineLabel", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            Dim graph As SalQuickGraph = hWnd
            graph.__Graph.SetChartStatLineLabel(CInt(index), CInt(statLine), color, family, Convert.ToDouble(size), CInt(style), CInt(weight))

            Return True

        End Function

        ''' <summary>
        ''' Copies a SAL numeric array into a zero-based Double array. A Nothing or empty input
        ''' yields Nothing rather than a zero-length array, so the SetChartData functions can pass
        ''' Nothing on to the chart.
        ''' </summary>
        Private Overloads Shared Function ToDoubleArray(ByVal value As SalNumericArray(Of SalDecimal)) As Double()

            If (value IsNot Nothing) AndAlso (value.Count > 0) Then
                ' UpperBound(0) is the highest index of the first dimension, and a VB array
                ' declaration takes an upper bound, not a length. For elements at 0 to 4, len is 4
                ' and a(len) holds five Doubles.
                Dim len As Integer = value.UpperBound(0)
                Dim a(len) As Double
                Dim i As Integer
                Dim element As SalDecimal
                For i = 0 To len
                    element = value(i)
                    ' A null SAL number becomes NaN rather than 0. This keeps a missing point
                    ' distinct from a real zero in the resulting array.
                    If element.IsNull Then
                        a(i) = Double.NaN
                    Else
                        ' A non-null element is converted to Double through SalDecimal's own
                        ' conversion.
                        a(i) = element
                    End If
                Next ' i
                Return a
            End If

            Return Nothing

        End Function

        Private Overloads Shared Function ToStringArray(ByVal value As SalArray(Of String)) As String()

            If (value IsNot Nothing) AndAlso (value.Count > 0) Then
                Dim len As Integer = value.UpperBound(0)
                Dim a(len) As String
                Dim i As Integer
                For i = 0 To len
                    a(i) = value(i)
                Next ' i
                Return a
            End If

            Return Nothing

        End Function

        ''' <summary>
        ''' Loads Y values and optional numeric X values into the series at index. The points count
        ''' is forwarded as given, separately from the array lengths, so it is never reconciled with
        ''' them here. For example, five Y values and an empty XValue forward a five-element array
        ''' and Nothing.
        ''' </summary>
        Public Shared Overloads Function SetChartData(ByVal hWnd As ISalWindow, ByVal index As Long, ByVal points As Long, ByVal YValue As SalNumericArray(Of SalDecimal), ByVal XValue As SalNumericArray(Of SalDecimal)) As Boolean
    
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartData", "hWnd is null", TraceLevel.Warning)
                Return False
            End If
            If Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartData", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            ' The conversions run only after both handle checks pass, so a rejected handle never
            ' reads the arrays. Each array is converted on its own, and nulls inside it become
            ' NaN.
            Dim yvalues As Double() = ToDoubleArray(YValue)
            Dim xvalues As Double() = ToDoubleArray(XValue)

            Dim graph As SalQuickGraph = hWnd
            graph.__Graph.SetChartData(CInt(index), CInt(points), yvalues, xvalues)

            Return True

        End Function

        ''' <summary>
        ''' Same as SetChartData, except that the X values are category strings copied by
        ''' ToStringArray. An empty XValue therefore arrives as Nothing, and null Y entries arrive
        ''' as NaN.
        ''' </summary>
        Public Shared Overloads Function SetChartDataWithXCategory(ByVal hWnd As ISalWindow, ByVal index As Long, ByVal points As Long, ByVal YValue As SalNumericArray(Of SalDecimal), ByVal XValue As SalArray(Of String)) As Boolean

            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartDataWithXCategory", "hWnd is null", TraceLevel.Warning)
                Return False
            End If
            If Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartDataWithXCategory", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            Dim yvalues As Double() = ToDoubleArray(YValue)
            Dim xvalues As String() = ToStringArray(XValue)

            Dim graph As SalQuickGraph = hWnd
            graph.__Graph.SetChartDataWithXCategory(CInt(index), CInt(points), yvalues, xvalues)

            Return True

        End Function

        ''' <summary>
        ''' Loads two Y arrays and one X array into the series at index. Each array is converted
        ''' independently, so any of the three may be Nothing while the others carry data, and no
        ''' length check ties them together.
        ''' </summary>
        Public Shared Function SetChartData2(ByVal hWnd As ISalWindow, ByVal index As Long, ByVal points As Long, ByVal YValue1 As SalNumericArray(Of SalDecimal), ByVal YValue2 As SalNumericArray(Of SalDecimal), ByVal XValue As SalNumericArray(Of SalDecimal)) As Boolean
 
            If hWnd Is Nothing Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartData2", "hWnd is null", TraceLevel.Warning)
                Return False
            End If
            If Not TypeOf hWnd Is SalQuickGraph Then
                SalTrace.WriteLine("SalQuickGraph", "SetChartData2", "hWnd is not a QuickGraph", TraceLevel.Warning)
                Return False
            End If

            Dim yvalues1 As Double() = ToDoubleArray(YValue1)
            Dim yvalues2 As Double() = ToDoubleArray(YValue2)
            Dim xvalues As Double() = ToDoubleArray(XValue)

            Dim graph As SalQuickGraph = hWnd
            graph.__Graph.SetChartData2(CInt(index), CInt(points), yvalues1, yvalues2, xvalues)

            Return True

        End Function

#End Region

#End Region

    End Class

End Namespace
