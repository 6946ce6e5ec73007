Imports Elmerio.TD.Runtime.SalSystem
Namespace Global.Elmerio.TD.Runtime.i18n
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Class Strings
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Elmerio.TD.Runtime.Strings", GetType(Strings).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to AxisSettings.
        '''</summary>
        Public Shared ReadOnly Property AxisTabTitle() As String
            Get
                Return ResourceManager.GetString("AxisTabTitle", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cancel.
        '''</summary>
        Public Shared ReadOnly Property Cancel() As String
            Get
                Return ResourceManager.GetString("Cancel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cascade.
        '''</summary>
        Public Shared ReadOnly Property Cascade() As String
            Get
                Return ResourceManager.GetString("Cascade", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Apply Changes to All.
        '''</summary>
        Public Shared ReadOnly Property cbForAll() As String
            Get
                Return ResourceManager.GetString("cbForAll", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &amp;Add to Custom Colors.
        '''</summary>
        Public Shared ReadOnly Property ColorAddToCustomColors() As String
            Get
                Return ResourceManager.GetString("ColorAddToCustomColors", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &amp;Basic color&apos;s:.
        '''</summary>
        Public Shared ReadOnly Property ColorBasicColors() As String
            Get
                Return ResourceManager.GetString("ColorBasicColors", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Blue.
        '''</summary>
        Public Shared ReadOnly Property ColorBlue() As String
            Get
                Return ResourceManager.GetString("ColorBlue", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cancel.
        '''</summary>
        Public Shared ReadOnly Property ColorCancel() As String
            Get
                Return ResourceManager.GetString("ColorCancel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to C&amp;ustom color&apos;s:.
        '''</summary>
        Public Shared ReadOnly Property ColorCustomColors() As String
            Get
                Return ResourceManager.GetString("ColorCustomColors", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &amp;Define Custom Colors.
        '''</summary>
        Public Shared ReadOnly Property ColorDefineCustomColors() As String
            Get
                Return ResourceManager.GetString("ColorDefineCustomColors", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Green.
        '''</summary>
        Public Shared ReadOnly Property ColorGreen() As String
            Get
                Return ResourceManager.GetString("ColorGreen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to OK.
        '''</summary>
        Public Shared ReadOnly Property ColorOK() As String
            Get
                Return ResourceManager.GetString("ColorOK", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &amp;Color|S&amp;olid.
        '''</summary>
        Public Shared ReadOnly Property ColorSwatch() As String
            Get
                Return ResourceManager.GetString("ColorSwatch", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Red.
        '''</summary>
        Public Shared ReadOnly Property ColrRed() As String
            Get
                Return ResourceManager.GetString("ColrRed", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cancel.
        '''</summary>
        Public Shared ReadOnly Property FontCancel() As String
            Get
                Return ResourceManager.GetString("FontCancel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &amp;Font.
        '''</summary>
        Public Shared ReadOnly Property FontFont() As String
            Get
                Return ResourceManager.GetString("FontFont", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Font&amp;size.
        '''</summary>
        Public Shared ReadOnly Property FontFontSize() As String
            Get
                Return ResourceManager.GetString("FontFontSize", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Font st&amp;yle.
        '''</summary>
        Public Shared ReadOnly Property FontFontStyle() As String
            Get
                Return ResourceManager.GetString("FontFontStyle", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to OK.
        '''</summary>
        Public Shared ReadOnly Property FontOK() As String
            Get
                Return ResourceManager.GetString("FontOK", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Sample.
        '''</summary>
        Public Shared ReadOnly Property FontSample() As String
            Get
                Return ResourceManager.GetString("FontSample", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Columns....
        '''</summary>
        Public Shared ReadOnly Property GridViewContextColumns() As String
            Get
                Return ResourceManager.GetString("GridViewContextColumns", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to filter.
        '''</summary>
        Public Shared ReadOnly Property GridViewContextFilteringEnabled() As String
            Get
                Return ResourceManager.GetString("GridViewContextFilteringEnabled", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Group By {0}.
        '''</summary>
        Public Shared ReadOnly Property GridViewContextGroupBy() As String
            Get
                Return ResourceManager.GetString("GridViewContextGroupBy", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Group By Box.
        '''</summary>
        Public Shared ReadOnly Property GridViewContextGroupByBox() As String
            Get
                Return ResourceManager.GetString("GridViewContextGroupByBox", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Sort Ascending.
        '''</summary>
        Public Shared ReadOnly Property GridViewContextSortAsc() As String
            Get
                Return ResourceManager.GetString("GridViewContextSortAsc", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Sort Descending.
        '''</summary>
        Public Shared ReadOnly Property GridViewContextSortDesc() As String
            Get
                Return ResourceManager.GetString("GridViewContextSortDesc", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &amp;2D Chart.
        '''</summary>
        Public Shared ReadOnly Property lbl2DChart() As String
            Get
                Return ResourceManager.GetString("lbl2DChart", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Chart:.
        '''</summary>
        Public Shared ReadOnly Property lbl3DChart() As String
            Get
                Return ResourceManager.GetString("lbl3DChart", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &amp;Labe|Al&amp;ignment:.
        '''</summary>
        Public Shared ReadOnly Property lblAlignment() As String
            Get
                Return ResourceManager.GetString("lblAlignment", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Angle:.
        '''</summary>
        Public Shared ReadOnly Property lblAngle() As String
            Get
                Return ResourceManager.GetString("lblAngle", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Animation.
        '''</summary>
        Public Shared ReadOnly Property lblAnimation() As String
            Get
                Return ResourceManager.GetString("lblAnimation", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Apply Changes.
        '''</summary>
        Public Shared ReadOnly Property lblApply() As String
            Get
                Return ResourceManager.GetString("lblApply", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to X-Axis.
        '''</summary>
        Public Shared ReadOnly Property lblAxisX() As String
            Get
                Return ResourceManager.GetString("lblAxisX", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Y-Axis.
        '''</summary>
        Public Shared ReadOnly Property lblAxisY() As String
            Get
                Return ResourceManager.GetString("lblAxisY", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Background.
        '''</summary>
        Public Shared ReadOnly Property lblBackground() As String
            Get
                Return ResourceManager.GetString("lblBackground", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Best fit line.
        '''</summary>
        Public Shared ReadOnly Property lblBestFitLine() As String
            Get
                Return ResourceManager.GetString("lblBestFitLine", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cancel.
        '''</summary>
        Public Shared ReadOnly Property lblCancel() As String
            Get
                Return ResourceManager.GetString("lblCancel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Chart Background.
        '''</summary>
        Public Shared ReadOnly Property lblChartBackground() As String
            Get
                Return ResourceManager.GetString("lblChartBackground", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Chart Default Font.
        '''</summary>
        Public Shared ReadOnly Property lblChartDefaultFont() As String
            Get
                Return ResourceManager.GetString("lblChartDefaultFont", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Chart Index:.
        '''</summary>
        Public Shared ReadOnly Property lblChartIndex() As String
            Get
                Return ResourceManager.GetString("lblChartIndex", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Chart Title:.
        '''</summary>
        Public Shared ReadOnly Property lblChartTitle() As String
            Get
                Return ResourceManager.GetString("lblChartTitle", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Clear Selection.
        '''</summary>
        Public Shared ReadOnly Property lblClearSelection() As String
            Get
                Return ResourceManager.GetString("lblClearSelection", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Color.
        '''</summary>
        Public Shared ReadOnly Property lblColor() As String
            Get
                Return ResourceManager.GetString("lblColor", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Data Sampling.
        '''</summary>
        Public Shared ReadOnly Property lblDataSampling() As String
            Get
                Return ResourceManager.GetString("lblDataSampling", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Data Set:.
        '''</summary>
        Public Shared ReadOnly Property lblDataSet() As String
            Get
                Return ResourceManager.GetString("lblDataSet", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Dock Position:.
        '''</summary>
        Public Shared ReadOnly Property lblDockPos() As String
            Get
                Return ResourceManager.GetString("lblDockPos", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Enable.
        '''</summary>
        Public Shared ReadOnly Property lblEnable() As String
            Get
                Return ResourceManager.GetString("lblEnable", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Fill Color:.
        '''</summary>
        Public Shared ReadOnly Property lblFillColor() As String
            Get
                Return ResourceManager.GetString("lblFillColor", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Fill Opposite Side.
        '''</summary>
        Public Shared ReadOnly Property lblFillOpposite() As String
            Get
                Return ResourceManager.GetString("lblFillOpposite", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Font:.
        '''</summary>
        Public Shared ReadOnly Property lblFont() As String
            Get
                Return ResourceManager.GetString("lblFont", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Bold.
        '''</summary>
        Public Shared ReadOnly Property lblFontBold() As String
            Get
                Return ResourceManager.GetString("lblFontBold", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Font Family:.
        '''</summary>
        Public Shared ReadOnly Property lblFontFamily() As String
            Get
                Return ResourceManager.GetString("lblFontFamily", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Italic.
        '''</summary>
        Public Shared ReadOnly Property lblFontItalic() As String
            Get
                Return ResourceManager.GetString("lblFontItalic", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Font Size:.
        '''</summary>
        Public Shared ReadOnly Property lblFontSize() As String
            Get
                Return ResourceManager.GetString("lblFontSize", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Foreground:.
        '''</summary>
        Public Shared ReadOnly Property lblForeground() As String
            Get
                Return ResourceManager.GetString("lblForeground", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Function:.
        '''</summary>
        Public Shared ReadOnly Property lblFunction() As String
            Get
                Return ResourceManager.GetString("lblFunction", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Grid Line.
        '''</summary>
        Public Shared ReadOnly Property lblGridLine() As String
            Get
                Return ResourceManager.GetString("lblGridLine", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Help.
        '''</summary>
        Public Shared ReadOnly Property lblHelp() As String
            Get
                Return ResourceManager.GetString("lblHelp", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to High:.
        '''</summary>
        Public Shared ReadOnly Property lblHigh() As String
            Get
                Return ResourceManager.GetString("lblHigh", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Horizontal.
        '''</summary>
        Public Shared ReadOnly Property lblHorizontal() As String
            Get
                Return ResourceManager.GetString("lblHorizontal", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Individual chart property:.
        '''</summary>
        Public Shared ReadOnly Property lblIndividualChartProperty() As String
            Get
                Return ResourceManager.GetString("lblIndividualChartProperty", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Label.
        '''</summary>
        Public Shared ReadOnly Property lblLabel() As String
            Get
                Return ResourceManager.GetString("lblLabel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Label Format:.
        '''</summary>
        Public Shared ReadOnly Property lblLabelFormat() As String
            Get
                Return ResourceManager.GetString("lblLabelFormat", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Limit Lines.
        '''</summary>
        Public Shared ReadOnly Property lblLimitLines() As String
            Get
                Return ResourceManager.GetString("lblLimitLines", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Logarithmic.
        '''</summary>
        Public Shared ReadOnly Property lblLogarithm() As String
            Get
                Return ResourceManager.GetString("lblLogarithm", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Low:.
        '''</summary>
        Public Shared ReadOnly Property lblLow() As String
            Get
                Return ResourceManager.GetString("lblLow", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Marker.
        '''</summary>
        Public Shared ReadOnly Property lblMarker() As String
            Get
                Return ResourceManager.GetString("lblMarker", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Max:.
        '''</summary>
        Public Shared ReadOnly Property lblMax() As String
            Get
                Return ResourceManager.GetString("lblMax", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Mean line.
        '''</summary>
        Public Shared ReadOnly Property lblMeanLine() As String
            Get
                Return ResourceManager.GetString("lblMeanLine", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Min:.
        '''</summary>
        Public Shared ReadOnly Property lblMin() As String
            Get
                Return ResourceManager.GetString("lblMin", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Min Max line.
        '''</summary>
        Public Shared ReadOnly Property lblMinMaxLine() As String
            Get
                Return ResourceManager.GetString("lblMinMaxLine", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Minimum Range:.
        '''</summary>
        Public Shared ReadOnly Property lblMinRange() As String
            Get
                Return ResourceManager.GetString("lblMinRange", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Normal.
        '''</summary>
        Public Shared ReadOnly Property lblNormal() As String
            Get
                Return ResourceManager.GetString("lblNormal", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to # of Points:.
        '''</summary>
        Public Shared ReadOnly Property lblNumOfPoints() As String
            Get
                Return ResourceManager.GetString("lblNumOfPoints", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to # of Data Sets:.
        '''</summary>
        Public Shared ReadOnly Property lblNumOfSets() As String
            Get
                Return ResourceManager.GetString("lblNumOfSets", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Overlay Chart.
        '''</summary>
        Public Shared ReadOnly Property lblOverlayChart() As String
            Get
                Return ResourceManager.GetString("lblOverlayChart", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Position:.
        '''</summary>
        Public Shared ReadOnly Property lblPosition() As String
            Get
                Return ResourceManager.GetString("lblPosition", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Range:.
        '''</summary>
        Public Shared ReadOnly Property lblRange() As String
            Get
                Return ResourceManager.GetString("lblRange", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Range End:.
        '''</summary>
        Public Shared ReadOnly Property lblRangeEnd() As String
            Get
                Return ResourceManager.GetString("lblRangeEnd", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Range Start:.
        '''</summary>
        Public Shared ReadOnly Property lblRangeStart() As String
            Get
                Return ResourceManager.GetString("lblRangeStart", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Shared Y-Axis.
        '''</summary>
        Public Shared ReadOnly Property lblSharedY() As String
            Get
                Return ResourceManager.GetString("lblSharedY", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Display Connectors.
        '''</summary>
        Public Shared ReadOnly Property lblShowConnectors() As String
            Get
                Return ResourceManager.GetString("lblShowConnectors", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Display Item Label.
        '''</summary>
        Public Shared ReadOnly Property lblShowItemLabel() As String
            Get
                Return ResourceManager.GetString("lblShowItemLabel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Display Item Symbol.
        '''</summary>
        Public Shared ReadOnly Property lblShowItemSymbol() As String
            Get
                Return ResourceManager.GetString("lblShowItemSymbol", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Show Legend.
        '''</summary>
        Public Shared ReadOnly Property lblShowLegend() As String
            Get
                Return ResourceManager.GetString("lblShowLegend", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Stacked.
        '''</summary>
        Public Shared ReadOnly Property lblStacked() As String
            Get
                Return ResourceManager.GetString("lblStacked", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Stacked 100%.
        '''</summary>
        Public Shared ReadOnly Property lblStacked100() As String
            Get
                Return ResourceManager.GetString("lblStacked100", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Stack Format:.
        '''</summary>
        Public Shared ReadOnly Property lblStackFormat() As String
            Get
                Return ResourceManager.GetString("lblStackFormat", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Statistical Lines.
        '''</summary>
        Public Shared ReadOnly Property lblStatisticalLines() As String
            Get
                Return ResourceManager.GetString("lblStatisticalLines", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Strip Line.
        '''</summary>
        Public Shared ReadOnly Property lblStripLine() As String
            Get
                Return ResourceManager.GetString("lblStripLine", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Style:.
        '''</summary>
        Public Shared ReadOnly Property lblStyle() As String
            Get
                Return ResourceManager.GetString("lblStyle", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Symbol:.
        '''</summary>
        Public Shared ReadOnly Property lblSymbol() As String
            Get
                Return ResourceManager.GetString("lblSymbol", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Thickness:.
        '''</summary>
        Public Shared ReadOnly Property lblThickness() As String
            Get
                Return ResourceManager.GetString("lblThickness", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Threshold:.
        '''</summary>
        Public Shared ReadOnly Property lblThreshold() As String
            Get
                Return ResourceManager.GetString("lblThreshold", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Ticks.
        '''</summary>
        Public Shared ReadOnly Property lblTicks() As String
            Get
                Return ResourceManager.GetString("lblTicks", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Title.
        '''</summary>
        Public Shared ReadOnly Property lblTitle() As String
            Get
                Return ResourceManager.GetString("lblTitle", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Visible.
        '''</summary>
        Public Shared ReadOnly Property lblVisible() As String
            Get
                Return ResourceManager.GetString("lblVisible", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Enable Zoom.
        '''</summary>
        Public Shared ReadOnly Property lblZoom() As String
            Get
                Return ResourceManager.GetString("lblZoom", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Legend.
        '''</summary>
        Public Shared ReadOnly Property LegendTabTitle() As String
            Get
                Return ResourceManager.GetString("LegendTabTitle", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cancel.
        '''</summary>
        Public Shared ReadOnly Property MailCancel() As String
            Get
                Return ResourceManager.GetString("MailCancel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &amp;Mail Login:.
        '''</summary>
        Public Shared ReadOnly Property MailMailLogin() As String
            Get
                Return ResourceManager.GetString("MailMailLogin", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to OK.
        '''</summary>
        Public Shared ReadOnly Property MailOK() As String
            Get
                Return ResourceManager.GetString("MailOK", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &amp;Password|:.
        '''</summary>
        Public Shared ReadOnly Property MailPassword() As String
            Get
                Return ResourceManager.GetString("MailPassword", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &amp;User Name:.
        '''</summary>
        Public Shared ReadOnly Property MailUserName() As String
            Get
                Return ResourceManager.GetString("MailUserName", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to No Date.
        '''</summary>
        Public Shared ReadOnly Property MonthNone() As String
            Get
                Return ResourceManager.GetString("MonthNone", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Today:.
        '''</summary>
        Public Shared ReadOnly Property MonthToday() As String
            Get
                Return ResourceManager.GetString("MonthToday", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to OK.
        '''</summary>
        Public Shared ReadOnly Property OK() As String
            Get
                Return ResourceManager.GetString("OK", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Overlay ChartY Settings.
        '''</summary>
        Public Shared ReadOnly Property OverlayTabTitle() As String
            Get
                Return ResourceManager.GetString("OverlayTabTitle", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Style.
        '''</summary>
        Public Shared ReadOnly Property PrimaryChartStyleTabTitle() As String
            Get
                Return ResourceManager.GetString("PrimaryChartStyleTabTitle", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to PrimaryChartX Settings.
        '''</summary>
        Public Shared ReadOnly Property PrimaryChartTabTitle() As String
            Get
                Return ResourceManager.GetString("PrimaryChartTabTitle", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Printer.
        '''</summary>
        Public Shared ReadOnly Property Printer() As String
            Get
                Return ResourceManager.GetString("Printer", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Printer Set Up.
        '''</summary>
        Public Shared ReadOnly Property PrinterSetupTitle() As String
            Get
                Return ResourceManager.GetString("PrinterSetupTitle", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Open.
        '''</summary>
        Public Shared ReadOnly Property RFOpen() As String
            Get
                Return ResourceManager.GetString("RFOpen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Redo.
        '''</summary>
        Public Shared ReadOnly Property RFTRedo() As String
            Get
                Return ResourceManager.GetString("RFTRedo", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Align &amp;Center.
        '''</summary>
        Public Shared ReadOnly Property RTAlignCenter() As String
            Get
                Return ResourceManager.GetString("RTAlignCenter", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &amp;Justify.
        '''</summary>
        Public Shared ReadOnly Property RTAlignJustify() As String
            Get
                Return ResourceManager.GetString("RTAlignJustify", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Align &amp;Left.
        '''</summary>
        Public Shared ReadOnly Property RTAlignLeft() As String
            Get
                Return ResourceManager.GetString("RTAlignLeft", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Align &amp;Right.
        '''</summary>
        Public Shared ReadOnly Property RTAlignRight() As String
            Get
                Return ResourceManager.GetString("RTAlignRight", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Background.
        '''</summary>
        Public Shared ReadOnly Property RTBackground() As String
            Get
                Return ResourceManager.GetString("RTBackground", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Bold.
        '''</summary>
        Public Shared ReadOnly Property RTBold() As String
            Get
                Return ResourceManager.GetString("RTBold", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &amp;Bullets.
        '''</summary>
        Public Shared ReadOnly Property RTBullets() As String
            Get
                Return ResourceManager.GetString("RTBullets", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Copy.
        '''</summary>
        Public Shared ReadOnly Property RTCopy() As String
            Get
                Return ResourceManager.GetString("RTCopy", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cut.
        '''</summary>
        Public Shared ReadOnly Property RTCut() As String
            Get
                Return ResourceManager.GetString("RTCut", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Decrease Indent.
        '''</summary>
        Public Shared ReadOnly Property RTDecreaseIndent() As String
            Get
                Return ResourceManager.GetString("RTDecreaseIndent", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Foreground.
        '''</summary>
        Public Shared ReadOnly Property RTForeground() As String
            Get
                Return ResourceManager.GetString("RTForeground", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Increase Indent.
        '''</summary>
        Public Shared ReadOnly Property RTIncreaseIndent() As String
            Get
                Return ResourceManager.GetString("RTIncreaseIndent", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Insert Image.
        '''</summary>
        Public Shared ReadOnly Property RTInsertImage() As String
            Get
                Return ResourceManager.GetString("RTInsertImage", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Insert Table.
        '''</summary>
        Public Shared ReadOnly Property RTInsertTable() As String
            Get
                Return ResourceManager.GetString("RTInsertTable", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Italic.
        '''</summary>
        Public Shared ReadOnly Property RTItalic() As String
            Get
                Return ResourceManager.GetString("RTItalic", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &amp;Background....
        '''</summary>
        Public Shared ReadOnly Property RTMenuBackground() As String
            Get
                Return ResourceManager.GetString("RTMenuBackground", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &amp;Bold.
        '''</summary>
        Public Shared ReadOnly Property RTMenuBold() As String
            Get
                Return ResourceManager.GetString("RTMenuBold", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &amp;Bullet.
        '''</summary>
        Public Shared ReadOnly Property RTMenuBullet() As String
            Get
                Return ResourceManager.GetString("RTMenuBullet", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Column.
        '''</summary>
        Public Shared ReadOnly Property RTMenuColumn() As String
            Get
                Return ResourceManager.GetString("RTMenuColumn", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Copy.
        '''</summary>
        Public Shared ReadOnly Property RTMenuCopy() As String
            Get
                Return ResourceManager.GetString("RTMenuCopy", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cu&amp;t.
        '''</summary>
        Public Shared ReadOnly Property RTMenuCut() As String
            Get
                Return ResourceManager.GetString("RTMenuCut", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Delete.
        '''</summary>
        Public Shared ReadOnly Property RTMenuDelete() As String
            Get
                Return ResourceManager.GetString("RTMenuDelete", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Foreground....
        '''</summary>
        Public Shared ReadOnly Property RTMenuForeground() As String
            Get
                Return ResourceManager.GetString("RTMenuForeground", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Insert.
        '''</summary>
        Public Shared ReadOnly Property RTMenuInsert() As String
            Get
                Return ResourceManager.GetString("RTMenuInsert", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &amp;Italic.
        '''</summary>
        Public Shared ReadOnly Property RTMenuItalic() As String
            Get
                Return ResourceManager.GetString("RTMenuItalic", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Number.
        '''</summary>
        Public Shared ReadOnly Property RTMenuNumber() As String
            Get
                Return ResourceManager.GetString("RTMenuNumber", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to P&amp;aste.
        '''</summary>
        Public Shared ReadOnly Property RTMenuPaste() As String
            Get
                Return ResourceManager.GetString("RTMenuPaste", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Row.
        '''</summary>
        Public Shared ReadOnly Property RTMenuRow() As String
            Get
                Return ResourceManager.GetString("RTMenuRow", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Table.
        '''</summary>
        Public Shared ReadOnly Property RTMenuTable() As String
            Get
                Return ResourceManager.GetString("RTMenuTable", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &amp;Table properties....
        '''</summary>
        Public Shared ReadOnly Property RTMenuTableProperties() As String
            Get
                Return ResourceManager.GetString("RTMenuTableProperties", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &amp;Underline.
        '''</summary>
        Public Shared ReadOnly Property RTMenuUnderline() As String
            Get
                Return ResourceManager.GetString("RTMenuUnderline", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to New.
        '''</summary>
        Public Shared ReadOnly Property RTNew() As String
            Get
                Return ResourceManager.GetString("RTNew", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &amp;Numbering.
        '''</summary>
        Public Shared ReadOnly Property RTNumbering() As String
            Get
                Return ResourceManager.GetString("RTNumbering", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Open.
        '''</summary>
        Public Shared ReadOnly Property RTOpen() As String
            Get
                Return ResourceManager.GetString("RTOpen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Paste.
        '''</summary>
        Public Shared ReadOnly Property RTPaste() As String
            Get
                Return ResourceManager.GetString("RTPaste", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Print.
        '''</summary>
        Public Shared ReadOnly Property RTPrint() As String
            Get
                Return ResourceManager.GetString("RTPrint", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Redo.
        '''</summary>
        Public Shared ReadOnly Property RTRedo() As String
            Get
                Return ResourceManager.GetString("RTRedo", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Save.
        '''</summary>
        Public Shared ReadOnly Property RTSave() As String
            Get
                Return ResourceManager.GetString("RTSave", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Underline.
        '''</summary>
        Public Shared ReadOnly Property RTUnderline() As String
            Get
                Return ResourceManager.GetString("RTUnderline", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Underline.
        '''</summary>
        Public Shared ReadOnly Property RTUnderlne() As String
            Get
                Return ResourceManager.GetString("RTUnderlne", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Undo.
        '''</summary>
        Public Shared ReadOnly Property RTUndo() As String
            Get
                Return ResourceManager.GetString("RTUndo", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Select All.
        '''</summary>
        Public Shared ReadOnly Property SelectAll() As String
            Get
                Return ResourceManager.GetString("SelectAll", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Alignment.
        '''</summary>
        Public Shared ReadOnly Property TableAlignment() As String
            Get
                Return ResourceManager.GetString("TableAlignment", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Automatic.
        '''</summary>
        Public Shared ReadOnly Property TableAutomaticFit() As String
            Get
                Return ResourceManager.GetString("TableAutomaticFit", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cancel.
        '''</summary>
        Public Shared ReadOnly Property TableCancel() As String
            Get
                Return ResourceManager.GetString("TableCancel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &amp;Choose.
        '''</summary>
        Public Shared ReadOnly Property TableChoose() As String
            Get
                Return ResourceManager.GetString("TableChoose", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Color.
        '''</summary>
        Public Shared ReadOnly Property TableColor() As String
            Get
                Return ResourceManager.GetString("TableColor", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Columns.
        '''</summary>
        Public Shared ReadOnly Property TableColumns() As String
            Get
                Return ResourceManager.GetString("TableColumns", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to OK.
        '''</summary>
        Public Shared ReadOnly Property TableOK() As String
            Get
                Return ResourceManager.GetString("TableOK", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Rows.
        '''</summary>
        Public Shared ReadOnly Property TableRows() As String
            Get
                Return ResourceManager.GetString("TableRows", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Thickness.
        '''</summary>
        Public Shared ReadOnly Property TableThickness() As String
            Get
                Return ResourceManager.GetString("TableThickness", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Tile &amp;Horizontally.
        '''</summary>
        Public Shared ReadOnly Property TileHorizontally() As String
            Get
                Return ResourceManager.GetString("TileHorizontally", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Tile &amp;Vertically.
        '''</summary>
        Public Shared ReadOnly Property TileVertically() As String
            Get
                Return ResourceManager.GetString("TileVertically", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Title.
        '''</summary>
        Public Shared ReadOnly Property Title() As String
            Get
                Return ResourceManager.GetString("Title", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Trendline.
        '''</summary>
        Public Shared ReadOnly Property TrendsTabTitle() As String
            Get
                Return ResourceManager.GetString("TrendsTabTitle", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
