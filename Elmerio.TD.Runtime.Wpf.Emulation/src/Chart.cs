/*
 * Wraps a GraphicsServer chart in a WPF Border and exposes a large set of flat, SAL-style
 * properties and arrays that are translated to and from the server's ChartProperty object model.
 * Assigning GraphSpec loads a ChartProperty from a named resource, or builds a default one, and
 * InitProperties copies its settings out into those properties. Draw goes the other way:
 * BuildChartProperty turns the properties back into a ChartProperty, and then series data from
 * either DataTable or the GraphData arrays is fed to the server. The SetChart* and Add* methods
 * skip the flat properties and edit server.CurrentChartProperty or call the server directly.
 * Clicks on the server's chart pass through the virtual OnChartClicked and OnClick hooks, with
 * HitPoint and HitSet updated between them.
 */
#region

using System;
using System.Data;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Media;
using Elmerio.TD.Common;
using Elmerio.TD.GraphicsServer;
using Elmerio.TD.Runtime.SalSystem;

#endregion

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    /// <summary>
    ///   Emulated Chart ActiveX class.
    /// </summary>
    public class Chart : Border
    {
        #region Construction and chart methods

        /// <summary>
        /// Kept from the constructor argument. The server's width and height are bound to this
        /// panel's actual size, not to this Border's.
        /// </summary>
        protected Panel myParent;

        /// <summary>
        /// Emulated chart class constructor
        /// </summary>
        /// <param name="parent">Specifies the parent Panel Object</param>
        public Chart(Panel parent)
            : base()
        {
            // These sizes fix the slot layout that later code indexes. FontName, FontSize and
            // FontStyle use slots 0 to 3 for title, axis title, general chart font and legend, as
            // InitProperties and BuildChartProperty assign them. _Background slot 0 is the chart
            // background and slot 2 the title background. Foreground slot 0 holds the title color
            // and slots 1, 3, 4, 6 and 7 the left, bottom, label, axis and grid colors. Arrays
            // created with size 0 start empty.
            DataField = new SalArray<string>(20);
            LabelText = new SalArray<string>(0);
            LegendText = new SalArray<string>(0);
            FontName = new SalArray<string>(4);
            ZLabelText = new SalArray<string>(0);
            GraphData = new SalArray<GraphDataSet>(0);
            ExtraData = new SalArray<GraphDataSet>(0);
            XPosData = new SalArray<GraphDataSet>(0);
            EBarGraphDataMinus = new SalArray<GraphDataSet>(0);
            EBarGraphDataPlus = new SalArray<GraphDataSet>(0);
            EBarXPosDataMinus = new SalArray<GraphDataSet>(0);
            EBarXPosDataPlus = new SalArray<GraphDataSet>(0);
            ZPosData = new SalArray<GraphDataSet>(0);
            DataLabelText = new SalArray<GraphStringSet>(0);
            YLabelText = new SalArray<GraphStringSet>(0);
            FontFamily = new SalNumericArray<SalDecimal>(4);
            FontSize = new SalNumericArray<SalDecimal>(4);
            FontStyle = new SalNumericArray<SalDecimal>(4);
            ColorData = new SalNumericArray<SalDecimal>(0);
            SymbolData = new SalNumericArray<SalDecimal>(0);
            Foreground = new SalNumericArray<SalDecimal>(14);
            _Background = new SalNumericArray<SalDecimal>(7);
            YAxisStyle = new SalNumericArray<SalDecimal>(2);
            YAxisTicks = new SalNumericArray<SalDecimal>(2);
            YAxisMin = new SalNumericArray<SalDecimal>(2);
            YAxisMax = new SalNumericArray<SalDecimal>(2);
            OverlayData = new SalNumericArray<SalDecimal>(0);
            YAxisPos = new SalNumericArray<SalDecimal>(2);
            SDKInfo = new SalNumericArray<SalDecimal>(9);
            PatternData = new SalNumericArray<SalDecimal>(0);
            ToolStat = new SalNumericArray<SalDecimal>(20);
            BackgroundStyle = new SalNumericArray<SalDecimal>(7);
            EBarSource = new SalNumericArray<SalDecimal>(2);
            EBarStyle = new SalNumericArray<SalDecimal>(2);
            EBarValue = new SalNumericArray<SalDecimal>(2);

            // Draw casts this value to GraphicsServer.DrawMode and passes it to SetDrawMode.
            // Series data is only built and sent when the cast gives Draw or Redraw.
            this.DrawMode = 3;

            this.BorderThickness = new Thickness(0.0);
            this.VerticalAlignment = VerticalAlignment.Stretch;
            this.HorizontalAlignment = HorizontalAlignment.Stretch;

            // The graphics server does the rendering. This Border only hosts it as its single
            // Child.
            server = new GraphicsServer.GraphicsServer
            {
                VerticalAlignment = VerticalAlignment.Stretch,
                HorizontalAlignment = HorizontalAlignment.Stretch,
                BorderThickness = new Thickness(0.0),
            };

            myParent = parent;
            // Binding to the parent's ActualWidth and ActualHeight makes the server resize with
            // the parent panel. Until WPF layout has run on the parent, both actual sizes are
            // zero.
            System.Windows.Data.Binding widthBind = new Binding("ActualWidth") { Source = parent };
            System.Windows.Data.Binding heightBind = new Binding("ActualHeight") { Source = parent };
            server.SetBinding(Control.WidthProperty, widthBind);
            server.SetBinding(Control.HeightProperty, heightBind);
            // Every chart click raised by the server is routed through server_OnChartClicked to
            // the virtual hooks below.
            server.OnChartClicked += server_OnChartClicked;
            this.Child = server;
        }

        private GraphicsServer.GraphicsServer server;

        /// <summary>
        /// Order matters to overrides. OnChartClicked runs before HitPoint and HitSet are updated,
        /// so inside it those properties still hold the previous click, while OnClick sees the new
        /// values. OnClick receives an empty EventArgs, so there the clicked item is only available
        /// through HitPoint and HitSet.
        /// </summary>
        void server_OnChartClicked(object sender, ChartClickedEvents arg)
        {
            OnChartClicked(arg.ClickedItem, arg.SeriesIndex);

            HitPoint = arg.ClickedItem;
            HitSet = arg.SeriesIndex;

            OnClick(new EventArgs());
        }

        // Properties

        /****************************   S T A R T    O F    P R O P E R T I E S  *******************************/

        public bool Hot { get; set; }
        public bool ToolBar { get; set; }
        public bool SDKMouse { get; set; }
        public bool SDKPaint { get; set; }
        public bool StatusBar { get; set; }
        public bool OverlayPatternedLines { get; set; }
        public bool OverlayThickLines { get; set; }

        
        /// <summary>
        /// Column names, one per series, that Draw looks up in DataTable. It is created with 20
        /// slots.
        /// </summary>
        public SalArray<string> DataField
        {
            get;
            set;
        }
        
 
        /// <summary>
        /// Category labels for the GraphData path of Draw. LegendText supplies the legend entries
        /// in that same path.
        /// </summary>
        public SalArray<string> LabelText
        {
            get;
            set;
        }

     
        public SalArray<string> LegendText
        {
            get;
            set;
        }

     
        public SalArray<string> FontName
        {
            get;
            set;
        }

  
        public SalArray<string> ZLabelText
        {
            get;
            set;
        }
     

        
        /// <summary>
        /// Column name that supplies category labels in the DataTable path of Draw. LegendField
        /// names the legend column the same way.
        /// </summary>
        public string LabelField { get; set; }
        
        
        public string LegendField { get; set; }
     
        
        public string GraphTitle { get; set; }
        
        public string GraphCaption { get; set; }
        
        public string ImageFile { get; set; }
        
        public string BottomTitle { get; set; }
     
        public string LeftTitle { get; set; }
      
        public string RightTitle { get; set; }
      
        public string Backdrop { get; set; }
      
        public string QuickData { get; set; }
 
        public string HelpFile { get; set; }
        
        public string PropertyCaption { get; set; }

     
        /// <summary>
        /// One entry per series. Each entry's Point array holds that series' Y values for the
        /// GraphData path of Draw.
        /// </summary>
        public SalArray<GraphDataSet> GraphData
        {
            get;
            set;
        }
     
        
        public SalArray<GraphDataSet> ExtraData
        {
            get;
            set;
        }
      

        /// <summary>
        /// X positions per series for the GraphData path. Series past the last entry reuse that
        /// entry's values.
        /// </summary>
        public SalArray<GraphDataSet> XPosData
        {
            get;
            set;
        }
        
 
        public SalArray<GraphDataSet> EBarGraphDataMinus
        {
            get;
            set;
        }
     
       
        public SalArray<GraphDataSet> EBarGraphDataPlus
        {
            get;
            set;
        }
        
    
        public SalArray<GraphDataSet> EBarXPosDataMinus
        {
            get;
            set;
        }

      
        public SalArray<GraphDataSet> EBarXPosDataPlus
        {
            get;
            set;
        }
        
     
        public SalArray<GraphDataSet> ZPosData
        {
            get;
            set;
        }
     

       
        /// <summary>
        /// Per-point data label text for each series. Draw reads it only when DataLabels is
        /// non-zero.
        /// </summary>
        public SalArray<GraphStringSet> DataLabelText
        {
            get;
            set;
        }
      
     
        public SalArray<GraphStringSet> YLabelText
        {
            get;
            set;
        }
     


    

        
        /// <summary>
        /// Set by server_OnChartClicked from the clicked item. HitSet receives the series index of
        /// the same click.
        /// </summary>
        public long HitPoint { get; set; }
       
        /// <summary>
        /// In the DataTable path, Draw only looks up the first min(NumSets, NumDataFields)
        /// DataField column names.
        /// </summary>
        public long NumDataFields { get; set; }

    
        /// <summary>
        /// Buffer length per series in Draw. Data beyond it is ignored, and shorter data leaves
        /// trailing zeros.
        /// </summary>
        public long NumPoints { get; set; }
      
        /// <summary>
        /// Number of series rows in Draw. When it is 0 in a drawing mode, Draw returns before
        /// building the chart or calling SetDrawMode.
        /// </summary>
        public long NumSets { get; set; }
       
        public long LegendPos { get; set; }
     
        public long LegendStyle { get; set; }
      

      
        /// <summary>
        /// GraphType and GraphStyle go together into SeriesProperty.CreateSeriesProperty in
        /// BuildChartProperty. InitProperties reads both back from ToQGTypeStyle.
        /// </summary>
        public long GraphType { get; set; }
        public long DrawMode { get; set; }
        public long DrawStyle { get; set; }
        public long Rotation { get; set; }
        public long Elevation { get; set; }
 
        public long GraphStyle { get; set; }
        /// <summary>
        /// A bit set: bit value 1 means no axis labels and bit value 64 means no legend.
        /// InitProperties writes it that way and BuildChartProperty reads it that way.
        /// </summary>
        public long XGraphStyle { get; set; }
        public long LineStats { get; set; }
        public long LabelEvery { get; set; }
        public long Labels { get; set; }
        /// <summary>
        /// BuildChartProperty turns 1 into a -90 degree X label rotation and any other value into
        /// 0.
        /// </summary>
        public long LabelStyle { get; set; }
        /// <summary>
        /// When non-zero, Draw copies DataLabelText in the GraphData path. When zero,
        /// BuildChartProperty also switches item labels off on the primary series.
        /// </summary>
        public long DataLabels { get; set; }
        /// <summary>
        /// Value 2 means a fixed range built from XAxisMin, XAxisMax and XAxisTicks. Any other
        /// value makes BuildChartProperty skip SetMinMaxValue for X.
        /// </summary>
        public long XAxisStyle { get; set; }
        public long XAxisTicks { get; set; }
        public SalDecimal XAxisMin { get; set; }
        public SalDecimal XAxisMax { get; set; }
        public long LeftTitleStyle { get; set; }
        public long GridStyle { get; set; }
        public long GridLineStyle { get; set; }
        /// <summary>
        /// 0 means no secondary series. 1 builds one that shares the primary Y axis, and any other
        /// non-zero value builds one that does not.
        /// </summary>
        public long OverlayGraph { get; set; }
        public long OverlayGraphStyle { get; set; }
        public long OverlayGraphType { get; set; }
        public long OverlayColor { get; set; }
        public long OverlayPattern { get; set; }
        public long OverlaySymbol { get; set; }
        public long PatternedLines { get; set; }
        public long SymbolSize { get; set; }
        public long ThickLines { get; set; }
        public long TickEvery { get; set; }
        public long Ticks { get; set; }
        public long XAxisPos { get; set; }
        public long RightTitleStyle { get; set; }
        public long BackdropStyle { get; set; }
        public long CageFlip { get; set; }
   
        public long CurveOrder { get; set; }
        public long CurveSteps { get; set; }
        public long CurveType { get; set; }
        public long DataReset { get; set; }
        public long PropDlg { get; set; }
        public long HitSet { get; set; }
        public long HitType { get; set; }
        public long MousePointer { get; set; }
        public long NWin { get; set; }
        public long Palette { get; set; }
        public long Perspective { get; set; }
        public long PrintStyle { get; set; }
        public long RandomData { get; set; }
        public long True3D { get; set; }
        public long CageEdgeColor { get; set; }
        public long CageStyle { get; set; }
        public long CageWallColor { get; set; }
        public long HotButton { get; set; }
        public long PropertyPages { get; set; }
        public long SurfaceColorMax { get; set; }
        public long SurfaceColorMin { get; set; }
        public long SurfaceWallColor { get; set; }
        public long True3DDepth {get; set; }
        public long True3DXGap { get; set; }
        public long True3DZGap { get; set; }
        public long XAxisMinorTicks { get; set; }
        public long YAxisMinorTicks { get; set; }
        public long ZAxisMax  { get; set; }
        public long ZAxisMin { get; set; }
        public long ZAxisStyle { get; set; }
        public long ZAxisTicks { get; set; }
        public SalNumericArray<SalDecimal> FontFamily      { get; set; }
        public SalNumericArray<SalDecimal> FontSize        { get; set; }
        public SalNumericArray<SalDecimal> FontStyle       { get; set; }
        public SalNumericArray<SalDecimal> ColorData       { get; set; }
        public SalNumericArray<SalDecimal> SymbolData      { get; set; }
        public SalNumericArray<SalDecimal> Foreground      { get; set; }
        public SalNumericArray<SalDecimal> _Background     { get; set; }
        public SalNumericArray<SalDecimal> YAxisStyle      { get; set; }
        public SalNumericArray<SalDecimal> YAxisTicks      { get; set; }
        public SalNumericArray<SalDecimal> YAxisMin        { get; set; }
        public SalNumericArray<SalDecimal> YAxisMax        { get; set; }
        public SalNumericArray<SalDecimal> OverlayData     { get; set; }
        public SalNumericArray<SalDecimal> YAxisPos        { get; set; }
        public SalNumericArray<SalDecimal> SDKInfo         { get; set; }
        public SalNumericArray<SalDecimal> PatternData     { get; set; }
        public SalNumericArray<SalDecimal> ToolStat        { get; set; }
        public SalNumericArray<SalDecimal> BackgroundStyle { get; set; }
        public SalNumericArray<SalDecimal> EBarSource      { get; set; }
        public SalNumericArray<SalDecimal> EBarStyle       { get; set; }
        public SalNumericArray<SalDecimal> EBarValue       { get; set; }

        /// <summary>
        /// When non-null, Draw reads series values from the columns named in DataField. GraphData,
        /// XPosData, DataLabelText, LabelText, LegendText and OverlayData are then ignored.
        /// </summary>
        public DataTable DataTable { get; set; }

        /// <summary>
        /// Write-only. The value is a resource name passed to NamedResourceManager, and a string
        /// result is deserialized into the server's ChartProperty. InitProperties then copies the
        /// installed chart into this object's properties, so values set earlier on those properties
        /// are overwritten wherever InitProperties writes them.
        /// </summary>
        public string GraphSpec
        {
            set
            {
                string xml = null;
                // Any exception from the lookup is swallowed. xml stays null, which selects the
                // default chart below.
                try
                {
                    xml = NamedResourceManager.GetNamedResource(value) as string;
                }
                catch { }

                if (xml != null)
                {
                    // DeserializeData runs outside the try block, so anything it throws reaches
                    // the setter's caller.
                    server.ChartProperty = ChartProperty.DeserializeData(xml);
                }
                else
                {
                    // Fallback chart: one set of ten points from CreateSeriesProperty(3, 0), which
                    // also covers a resource that is not a string.
                    var ch = new ChartProperty();
                    var cs = SeriesProperty.CreateSeriesProperty(3, 0);
                    cs.NumSets = 1;
                    cs.NumPoints = 10;
                    ch.PrimarySeries = cs;
                    server.ChartProperty = ch;
                }

                // Reads back server.ChartProperty, so the properties mirror whichever chart was
                // just installed.
                InitProperties(server.ChartProperty);
            }
        }

        /// <summary>
        /// Translates a ChartProperty into the flat properties. Series counts and type come from
        /// the primary series, and the label and legend flags become XGraphStyle bits. Fonts fill
        /// the four font slots, and colors go into Foreground and _Background through
        /// Utils.GetColorCode. Axis ranges, axis colors and titles come from GetQGAxis, and the
        /// overlay settings from the secondary series.
        /// </summary>
        private void InitProperties(ChartProperty chart)
        {
            SeriesProperty primarySeries = chart.PrimarySeries;

            // 일단 Simple Graph 타입은 고려하지 않고 생각함..
            // Simple Graph 타입을 고려하려면 GraphData, Extra, XPosData 는 한 줄(행)에 대한 데이터임에 유의
            NumSets = primarySeries.NumSets;
            NumPoints = primarySeries.NumPoints;
            LineStats = (long)primarySeries.StatLines;
            // Only a flag is carried over: 1 when the primary series shows item labels, otherwise
            // 0.
            DataLabels = (primarySeries.ShowItemLabel ? 1 : 0);

            // Example: a chart with labels but no legend gives 0 | 64 = 64, and one with neither
            // gives 65.
            XGraphStyle =
                  (chart.HasLabel ? 0: 1)
                | (chart.HasLegend ? 0: 64)
                ;

            QGTypeStyle typeStyle = primarySeries.ToQGTypeStyle();
            GraphType = typeStyle.Type;
            GraphStyle = typeStyle.Style;

            // Font
            FontName[0] = "Arial";
            // All four name slots start as Arial. The title, axis, chart and legend blocks below
            // replace a slot only when the matching font object exists.
            FontName[1] = "Arial";
            FontName[2] = "Arial";
            FontName[3] = "Arial";

            FontSize[0] = 20;
            FontSize[0] = 15;
            FontSize[0] = 10;
            FontSize[0] = 10;

            // All seven slots start at 7. Slot 2 is replaced below when a title exists, and slot 0
            // always from the chart background.
            _Background[0] = 7;   // 차트 바탕
            _Background[1] = 7;   // 상단 바탕
            _Background[2] = 7;   // 제목 바탕
            _Background[3] = 7;   // 하단 바탕                
            _Background[4] = 7;   // 하단 바탕
            _Background[5] = 7;   // 좌측 바탕
            _Background[6] = 7;   // 우측 바탕

            // Without a title, GraphTitle, font slot 0 and the title color slots keep their
            // earlier values.
            if (chart.Title != null)
            {
                GraphTitle = chart.Title.Text;
                if (chart.Title.Font != null)
                {
                    QGFont qgFont = chart.Title.Font.ToQGFont();
                    FontName[0] = qgFont.Name;
                    FontSize[0] = qgFont.Size;
                    FontStyle[0] = qgFont.Style;
                }
                // Utils.GetColorCode turns the title's color values into the numeric codes stored
                // in Foreground and _Background.
                Foreground[0] = Utils.GetColorCode(chart.Title.Foreground);
                _Background[2] = Utils.GetColorCode(chart.Title.Background);
            }

            if (chart.Legend != null)
            {
                // ToLegendPos maps the legend's placement to a number. BuildChartProperty passes
                // that number straight to the LegendProperty constructor.
                LegendPos = (long)chart.Legend.ToLegendPos();
                if (chart.Legend.Font != null)
                {
                    QGFont legendFont = chart.Legend.Font.ToQGFont();
                    FontName[3] = legendFont.Name;
                    FontSize[3] = legendFont.Size;
                    FontStyle[3] = legendFont.Style;
                }

            }

            if (chart.Font != null)
            {
                QGFont font = chart.Font.ToQGFont();
                FontName[2] = font.Name;
                FontSize[2] = font.Size;
                FontStyle[2] = font.Style;
            }


            // Only the X axis title font is read into slot 1. BuildChartProperty later applies
            // slot 1 to both axis titles.
            if (chart.AxisX.TitleFont != null)
            {
                QGFont axisFont = chart.AxisX.TitleFont.ToQGFont();
                FontName[1] = axisFont.Name;
                FontSize[1] = axisFont.Size;
                FontStyle[1] = axisFont.Style;
            }


            // Overwrites slot 0 unconditionally, replacing the default set above.
            _Background[0] = Utils.GetColorCode(chart.Background);
            DrawStyle = chart.DrawStyle;

            // Colors and symbols are copied element by element into ColorData and SymbolData,
            // which the constructor creates empty.
            if (chart.ColorData != null)
            {
                for (int i = 0; i < chart.ColorData.Length; i++)
                {
                    ColorData[i] = chart.ColorData[i];
                }
            }

            if (chart.SymbolData != null)
            {
                for (int i = 0; i < chart.SymbolData.Length; i++)
                {
                    SymbolData[i] = chart.SymbolData[i];
                }
            }

            // Any non-zero rotation becomes 1. For example, a 45 degree angle comes back from
            // BuildChartProperty as -90.
            LabelStyle = (chart.AxisX.LabelRotationAngle == 0 ? 0 : 1);

            if (chart.AxisX.EnableRange)
            {
                XAxisStyle = 2;
                XAxisMin = new SalDecimal(chart.AxisX.MinValue);
                XAxisMax = new SalDecimal(chart.AxisX.MaxValue);
                // When StepCount is not positive, the tick count is derived from the range. Min 0,
                // max 100 and step 20 give (100 - 0) / 20 = 5 ticks. BuildChartProperty later
                // divides the range by that count to get a step of 20 back.
                XAxisTicks = (chart.AxisX.StepCount > 0 ? chart.AxisX.StepCount : (long)((chart.AxisX.MaxValue - chart.AxisX.MinValue) / chart.AxisX.Step));
            }
            else
            {
                // With no enabled range, the bounds become SalDecimal.Null, and style 0 makes
                // BuildChartProperty skip the X range.
                XAxisStyle = 0;
                XAxisMin = SalDecimal.Null;
                XAxisMax = SalDecimal.Null;
            }

            // Only slot 0 of the two-slot Y arrays is used, and its tick count is derived the same
            // way as for X.
            if (chart.AxisY.EnableRange)
            {
                YAxisStyle[0] = 2;
                YAxisMin[0] = new SalDecimal(chart.AxisY.MinValue);
                YAxisMax[0] = new SalDecimal(chart.AxisY.MaxValue);
                YAxisTicks[0] = (chart.AxisY.StepCount > 0 ? chart.AxisY.StepCount : (long)((chart.AxisY.MaxValue - chart.AxisY.MinValue) / chart.AxisY.Step));
            }
            else
            {
                YAxisStyle[0] = 0;
                YAxisMin[0] = SalDecimal.Null;
                YAxisMax[0] = SalDecimal.Null;
            }

            // GetQGAxis gathers label mode, grid style, grid line style, axis colors and titles
            // into one object. BuildChartProperty sends them back through SetAxisProperties,
            // SetAxisTitles and SetAxisColors.
            QGAxis xax = chart.GetQGAxis();
            Labels = xax.Labels;
            GridStyle = xax.Style;
            GridLineStyle = xax.LineStyle;

            Foreground[1] = xax.LeftColor;
            Foreground[3] = xax.BottomColor;
            Foreground[4] = xax.LabelColor;
            Foreground[6] = xax.AxisColor;
            Foreground[7] = xax.GridColor;
            LeftTitle = xax.LeftTitle;
            BottomTitle = xax.BottomTitle;

            SeriesProperty overlaySeries;
            // Without a secondary series, the overlay properties keep their previous values,
            // OverlayGraph included.
            if ((overlaySeries = chart.SecondarySeries) != null)
            {
                typeStyle = overlaySeries.ToQGTypeStyle();
                OverlayGraphStyle = typeStyle.Style;
                OverlaySymbol = overlaySeries.Marker;
                OverlayColor = Utils.GetColorCode(overlaySeries.Color);
                // A shared primary Y axis maps to 1 and anything else to 0. BuildChartProperty
                // creates a secondary series only for a non-zero value.
                OverlayGraph = overlaySeries.SharePrimaryAxisY ? 1 : 0;
            }
        }

        /// <summary>
        /// Builds a new ChartProperty from the flat properties, the reverse of InitProperties. Draw
        /// calls it on every Draw or Redraw and installs the result on the server. It also writes
        /// default sizes back into FontSize, so it changes this object's own state.
        /// </summary>
        private ChartProperty BuildChartProperty()
        {
            ChartProperty chart = new ChartProperty();
            SeriesProperty primarySeries = SeriesProperty.CreateSeriesProperty((int)GraphType, (int)GraphStyle);
            primarySeries.NumSets = (int)NumSets;
            primarySeries.NumPoints = (int)NumPoints;
            chart.PrimarySeries = primarySeries;

            // Bit value 1 clear means labels are shown, and bit value 64 clear means a legend is
            // shown. For example, XGraphStyle 64 gives labels without a legend.
            chart.HasLabel = (XGraphStyle & 1) == 0;


            chart.HasLegend = (XGraphStyle & (1 << 6)) == 0;
            chart.DrawStyle = (int)DrawStyle;

             // Option Value 값을 실제 font size에 맞춘다
            if ((int)FontSize[0] == 0)
            {
                // Slots that cast to 0 are replaced in place with 200, 150, 100 and 100 for the
                // title, axis-title, chart and legend slots. An unset title size therefore becomes
                // 200 and stays 200 in FontSize[0] after this call.
                FontSize[0] = 200;
            }
            if ((int)FontSize[1] == 0)
                    {
                FontSize[1] =  150;
            }
            if ((int)FontSize[2] == 0)
            {
                FontSize[2] = 100;
            } 
            if ((int)FontSize[3] == 0)   
            {
                FontSize[3] = 100;

            }
            // _Background slot 0 sets the chart color, and font slot 2 sets the chart's general
            // font.
            chart.SetColor((int)_Background[0]);
            chart.Font = new FontSetting(FontName[2], (int)FontSize[2], (int)FontStyle[2]);

            // Copied only when non-empty. Otherwise chart.ColorData keeps whatever a new
            // ChartProperty holds, and the same applies to SymbolData.
            if (ColorData.Count > 0)
            {
                int dataCount = ColorData.Count;

                chart.ColorData = new int[dataCount];
                for (int i = 0; i < dataCount; i++)
                {
                    chart.ColorData[i] = (int)ColorData[i];
                }
            }

            if (SymbolData.Count > 0)
            {
                int symCount = SymbolData.Count;

                chart.SymbolData = new int[symCount];
                for (int i = 0; i < symCount; i++)
                {
                    chart.SymbolData[i] = (int)SymbolData[i];
                }
            }

            // A title is created only for a non-empty GraphTitle. It uses font slot 0,
            // Foreground[0] for the text color and _Background[2] for the background.
            if (!string.IsNullOrEmpty(GraphTitle))
            {
                var ctl = new TitleProperty(GraphTitle);
                ctl.Font = new FontSetting(FontName[0], (int)FontSize[0], (int)FontStyle[0]);
                ctl.SetColor((int)Foreground[0], (int)_Background[2]);

                chart.Title = ctl;
            }

            // A legend object is always created from LegendPos. After the defaulting above,
            // FontSize[3] is never 0, so the legend font's size is set to 0 unless FontSize[3] is
            // negative.
            LegendProperty legend = new LegendProperty((int)LegendPos);
            legend.Font = new FontSetting(FontName[3], (int)FontSize[3], (int)FontStyle[3]);
            //실제 폰트 크기를 0으로 초기화함 
            //* width 조정에서 발생하는 현상 
            if ((int)FontSize[3] > 0)
                legend.Font.FontSize = 0;
            
            chart.Legend = legend;

            // Only LabelStyle 1 rotates the X labels, by -90 degrees.
            chart.AxisX.LabelRotationAngle = (LabelStyle == 1 ? -90 : 0);

            // axis configuration


            chart.AxisX.TitleFont = new FontSetting(FontName[1], (int)FontSize[1], (int)FontStyle[1]);
            // The Y axis title gets the same slot-1 font as the X axis title.
            chart.AxisY.TitleFont = chart.AxisX.TitleFont;

            if (XAxisStyle == 2)
            {
                // Bounds are converted to int before becoming float, so a bound such as 2.5 does
                // not reach the axis as 2.5. The step is the range divided by XAxisTicks: 0 to 100
                // with 4 ticks gives 25.
                float xMin = (int)XAxisMin;
                float xMax = (int)XAxisMax;
                float xStep = (xMax - xMin) / XAxisTicks;
                chart.AxisX.SetMinMaxValue(xMin, xMax, xStep);
            }

            if (YAxisStyle[0] == 2)
            {
                // Same conversion for slot 0 of the Y arrays. The tick count is also converted to
                // int before the division.
                float yMin = (int)YAxisMin[0];
                float yMax = (int)YAxisMax[0];
                float yStep = ((yMax - yMin) / (int)YAxisTicks[0]);
                chart.AxisY.SetMinMaxValue(yMin, yMax, yStep);
            }

            // Foreground[7] supplies the grid color, and slots 1, 3, 4 and 6 supply the left,
            // bottom, label and axis colors. Whether the primary series is horizontal is passed
            // along to both title and color setup.
            chart.SetAxisProperties((int)Labels, (int)GridStyle, (int)Foreground[7], (int)GridLineStyle);
            chart.SetAxisTitles(LeftTitle, BottomTitle, primarySeries.IsHorizontal);
            chart.SetAxisColors((int)Foreground[1], (int)Foreground[3], (int)Foreground[4], (int)Foreground[6], primarySeries.IsHorizontal);

            // LineStats is cast straight to the StatLine flags. DataLabels can only switch item
            // labels off; otherwise ShowItemLabel keeps the value CreateSeriesProperty gave it.
            primarySeries.StatLines = (StatLine)(int)LineStats;
            if (primarySeries.ShowItemLabel && DataLabels == 0)
            {
                primarySeries.ShowItemLabel = false;
            }

            // The overlay is built as series type 6 with one set and the primary's point count.
            // OverlayGraph 1 shares the primary Y axis, and other non-zero values do not.
            if (OverlayGraph != 0)
            {
                SeriesProperty overlaySeries = SeriesProperty.CreateSeriesProperty(6, (int)OverlayGraphStyle);
                overlaySeries.SetMarkerShape((int)OverlaySymbol);
                overlaySeries.SetColor((int)OverlayColor);
                overlaySeries.ShowItemLabel = false;
                overlaySeries.SharePrimaryAxisY = (OverlayGraph == 1);

                overlaySeries.NumSets = 1;
                overlaySeries.NumPoints = (int)NumPoints;
                chart.SecondarySeries = overlaySeries;
            }

            return chart;
        }

        /// <summary>
        /// Sends data only when DrawMode converts to Draw or Redraw. In that case it rebuilds and
        /// installs the chart, fills buffers of NumSets by NumPoints from either DataTable or the
        /// SAL arrays, and hands them to UpdateChartData. SetDrawMode runs at the end for every
        /// mode, except when NumSets is 0 in a drawing mode.
        /// </summary>
        public void Draw()
        {
            GraphicsServer.DrawMode dmode = (GraphicsServer.DrawMode)DrawMode;
            if (dmode == GraphicsServer.DrawMode.Draw || dmode == GraphicsServer.DrawMode.Redraw)
            {
                int seriesNum = (int)NumSets;
                int bufLen = (int)NumPoints;

                double[,] YPoints = null, XPoints = null, SecondaryYPoints = null;
                string[] labelText = null, legendText = null;
                string[,] dlabelText = null;

                // Returning here also skips the final SetDrawMode call.
                if (seriesNum == 0)
                {
                    return;
                }

                ChartProperty chart = BuildChartProperty();
                server.ChartProperty = chart;

                if (DataTable != null)
                {
                    DataTable table = DataTable;
                    // Only the first min(NumSets, NumDataFields) series are read. NumSets 3 with
                    // NumDataFields 2 reads two columns and leaves the third series at zero.
                    int count = Math.Min(seriesNum, (int)NumDataFields);

                    YPoints = new double[seriesNum, bufLen];
                    labelText = null;
                    legendText = null;

                    for (int iSet = 0; iSet < count; iSet++)
                    {
                        // A DataField name that is not a column leaves that series all zeros
                        // instead of failing.
                        int fieldIndex = table.Columns.IndexOf(DataField[iSet]);
                        if (fieldIndex == -1)
                        {
                            continue;
                        }
                        // Rows past NumPoints are ignored. With fewer rows than NumPoints, the
                        // remaining points stay 0.
                        int rowCount = Math.Min(bufLen, table.Rows.Count);
                        for (int iRow = 0; iRow < rowCount; iRow++)
                        {
                            DataRow drow = table.Rows[iRow];
                            object cellValue = drow[fieldIndex];
                            double val = 0;
                            try
                            {
                                val = Convert.ToDouble(cellValue);
                            }
                            catch
                            { }

                            YPoints[iSet, iRow] = val;
                        }
                    }

                    // Label and legend columns are looked up only when the chart shows labels or a
                    // legend, and a missing column leaves its array null. In this path the legend
                    // text is taken one entry per row, like the labels.
                    int xLabelIndex = (chart.HasLabel ? table.Columns.IndexOf(LabelField) : -1);
                    int legendIndex = (chart.HasLegend ? table.Columns.IndexOf(LegendField) : -1);

                    if (xLabelIndex != -1)
                    {
                        labelText = new string[bufLen];
                    }

                    if (legendIndex != -1)
                    {
                        legendText = new string[bufLen];
                    }

                    if (xLabelIndex != -1 || legendIndex != -1)
                    {
                        int labelRowCount = Math.Min(bufLen, table.Rows.Count);
                        for (int iRow = 0; iRow < labelRowCount; iRow++)
                        {
                            DataRow drow = table.Rows[iRow];
                            if (xLabelIndex != -1)
                            {
                                labelText[iRow] = drow[xLabelIndex].ToString();
                            }

                            if (legendIndex != -1)
                            {
                                legendText[iRow] = drow[legendIndex].ToString();
                            }
                        }
                    }
                }
                else if (GraphData.Count > 0)
                {
                    int itemCount = 0;
                    // Each GraphData entry is one series. Entries beyond NumSets are ignored, and
                    // series without an entry stay zero. Each series' length is the smaller of
                    // NumPoints and its array's upper bound plus one.
                    int bufCount = Math.Min(GraphData.Count, seriesNum);
                    YPoints = new double[seriesNum, bufLen];
                    for (int mIndex = 0; mIndex < bufCount; mIndex++)
                    {
                        SalNumericArray<SalDecimal> YSet = GraphData[mIndex].Point;                    
                        itemCount = Math.Min(bufLen, YSet.get_UpperBound(0) + 1);

                        for (int nIndex = 0; nIndex < itemCount; nIndex++)
                        {
                            // The SalDecimal is converted to decimal and then to double.
                            YPoints[mIndex, nIndex] = (double)(decimal)YSet[nIndex];
                        }
                    }

                    if (XPosData.Count > 0)
                    {
                        XPoints = new double[seriesNum, bufLen];
                        bufCount = Math.Min(XPosData.Count, seriesNum);
                        for (int mIndex = 0; mIndex < bufCount; mIndex++)
                        {
                            var XSet = XPosData[mIndex].Point;
                            itemCount = Math.Min(bufLen, XSet.get_UpperBound(0) + 1);

                            for (int nIndex = 0; nIndex < itemCount; nIndex++)
                            {
                                // X positions are converted to int before being stored as double.
                                XPoints[mIndex, nIndex] = (int)XSet[nIndex];
                            }                       
                        }

                        // Series without their own XPosData entry reuse the last entry's X values,
                        // up to that entry's point count. NumSets 3 with one XPosData entry gives
                        // series 1 and 2 the X values of series 0.
                        for (int mIndex = bufCount; mIndex < seriesNum; mIndex++)
                        {
                            for (int nIndex = 0; nIndex < itemCount; nIndex++)
                            {
                                XPoints[mIndex, nIndex] = XPoints[(bufCount - 1), nIndex];
                            }
                        }
                    }

                    // Data labels are copied only when DataLabels is non-zero. Cells without text
                    // remain null.
                    if (DataLabels != 0 && DataLabelText.Count > 0)
                    {
                        dlabelText = new string[seriesNum, bufLen];
                        bufCount = Math.Min(DataLabelText.Count, seriesNum);
                        for (int mIndex = 0; mIndex < bufCount; mIndex++)
                        {
                            SalArray<string> DLabel_Set = DataLabelText[mIndex].Point;
                            itemCount = Math.Min(bufLen, DLabel_Set.get_UpperBound(0) + 1);

                            for (int nIndex = 0; nIndex < itemCount; nIndex++)
                            {
                                dlabelText[mIndex, nIndex] = DLabel_Set[nIndex];
                            }
                        }
                    }
                    // Category labels are padded with nulls or truncated to NumPoints. Legend text
                    // below is copied whole, one entry per LegendText element, with no NumPoints
                    // limit.
                    itemCount = LabelText.Count;
                    if (itemCount > 0)
                    {
                        labelText = new string[bufLen];
                        Array.Copy(LabelText.NativeArray, labelText, Math.Min(itemCount, bufLen));
                    }
                    itemCount = LegendText.Count;
                    if (itemCount > 0)
                    {
                        legendText = new string[itemCount];
                        Array.Copy(LegendText.NativeArray, legendText, itemCount);
                    }

                    // Overlay values fill a single row and are read only when OverlayGraph is
                    // non-zero. Like X positions, they are converted to int.
                    if (OverlayGraph != 0 && OverlayData.Count > 0)
                    {
                        SecondaryYPoints = new double[1, bufLen];
                        itemCount = Math.Min(bufLen, OverlayData.get_UpperBound(0) + 1);

                        for (int nIndex = 0; nIndex < itemCount; nIndex++)
                        {
                            SecondaryYPoints[0, nIndex] = (int)OverlayData[nIndex];
                        }

                    }

                }

                // Series index 0 receives the primary data. When neither DataTable nor GraphData
                // supplied anything, every buffer passed here is null.
                server.UpdateChartData(0, seriesNum, bufLen, YPoints, XPoints, dlabelText, labelText, legendText);

                // The secondary series gets index 1 and a single set. SecondaryYPoints is null in
                // the DataTable path or when OverlayData is empty.
                if (chart.SecondarySeries != null)
                {
                    server.UpdateChartData(1, 1, bufLen, SecondaryYPoints, null, null, null, null);
                }
            }
           
            // Runs for every DrawMode value, including those that skipped the data block.
            server.SetDrawMode((int)DrawMode);
        }

        // Methods

        /// <summary>
        /// Actual Click event method
        /// </summary>
        /// <param name="args">Specifies the EventArgs</param>
        public virtual void OnClick(EventArgs args)
        {
            // Empty default for subclasses. When server_OnChartClicked calls it, HitPoint and
            // HitSet already hold the current click.
            return;
        }

        /// <summary>
        /// Emulation method for Chart.ChartClicked
        /// </summary>
        /// <param name="item">Specifies the item</param>
        /// <param name="index">Specifies the index</param>
        public virtual void OnChartClicked(int item, int index)
        {
            // Empty default. It receives the clicked item and series index before HitPoint and
            // HitSet change.
            return;
        }


        // Special case methods
        // SetChartRandomData: Used during Design for the ActiveX

        /// <summary>
        /// Simple chart builder
        /// </summary>
        public void SetChartRandomData(int points)
        {
            // Walks chart areas by asking the server to select index 0, 1, 2 and so on until
            // SetCurrentChartArea returns false, so this changes which area is current.
            for (int iChart = 0; server.SetCurrentChartArea(iChart); iChart++)
            {
                int dataIndex = 0;
                foreach (var ser in server.CurrentChartProperty.Series)
                {
                    // A series is addressed as the area index shifted left by 8 plus the series
                    // position, so area 1, series 2 gives 256 + 2 = 258. The call chosen matches
                    // the series' RequiredElements, and a series needing any other count gets no
                    // data.
                    int index = (iChart << 8) + dataIndex;
                    switch (ser.RequiredElements)
                    {
                        case 1:
                            server.SetChartData(index, points, null, null, null);
                            break;
                        case 2:
                            server.SetChartData2(index, points, null, null, null, null);
                            break;
                        case 4:
                            server.SetChartData4(index, points, null, null, null, null, null, null);
                            break;
                    }
                    dataIndex++;
                }
            }

        }


        // Chart Property Methods

        /// <summary>
        /// Apply Chart Property to Chart
        /// </summary>
        public void ApplyChartProperties()
        {
            server.ConfigureChart();
        }

        /// <summary>
        /// Reset Chart Properties to Default
        /// </summary>
        public void ResetChartProperties()
        {
            // Clear runs first, then a new ChartProperty replaces the old one.
            server.Clear();
            server.ChartProperty = new ChartProperty();
        }

        /// <summary>
        /// Set Chart Title
        /// </summary>
        public void SetChartTitle(string text)
        {
            // Creates the title on first use; later calls only change its text.
            var title = server.CurrentChartProperty.Title;
            if (title == null)
            {
                server.CurrentChartProperty.Title = new TitleProperty(text);
            }
            else
            {
                title.Text = text;
            }
        }


        /// <summary>
        /// Set Chart Title Color
        /// </summary>
        public void SetChartTitleColor(string foreColor, string backColor)
        {
            // Like the other title and legend setters, a missing object is created and attached
            // before being changed, so these setters can be called in any order.
            var title = server.CurrentChartProperty.Title;
            if (title == null)
            {
                title = new TitleProperty();
                server.CurrentChartProperty.Title = title;
            }

            title.Foreground = foreColor;
            title.Background = backColor;
        }


        /// <summary>
        /// Set Chart Title font
        /// </summary>
        public void SetChartTitleFont(string family, double size, int style, int weight)
        {
            var title = server.CurrentChartProperty.Title;
            if (title == null)
            {
                title = new TitleProperty();
                server.CurrentChartProperty.Title = title;
            }

            title.Font = new FontSetting(family, size, style, weight);
        }



        /// <summary>
        /// Set Chart Legend Color
        /// </summary>
        public void SetChartLegendColor(string foreColor, string backColor)
        {
            LegendProperty legend = server.CurrentChartProperty.Legend;
            if (legend == null)
            {
                legend = new LegendProperty();
                server.CurrentChartProperty.Legend = legend;
            }
            legend.Foreground = foreColor;
            legend.Background = backColor;
        }


        /// <summary>
        /// Set Chart Legend Font
        /// </summary>
        public void SetChartLegendFont(string family, double size, int style, int weight)
        {
            LegendProperty legend = server.CurrentChartProperty.Legend;
            if (legend == null)
            {
                legend = new LegendProperty();
                server.CurrentChartProperty.Legend = legend;
            }

            legend.Font = new FontSetting(family, size, style, weight);
        }


        /// <summary>
        /// Set Chart Legend Position
        /// </summary>
        /// <param name="position">Top, Bottom, Left or Right</param>
        /// <param name="align">Min, Center or Max</param>
        public void SetChartLegendPosition(int position, int align)
        {
            // Positions outside 0..3 fall back to 2, and alignments outside 0..4 fall back to 1,
            // before the casts. Position 7 with alignment -1 becomes 2 and 1.
            LegendProperty legend = server.CurrentChartProperty.Legend;
            if (legend == null)
            {
                legend = new LegendProperty();
                server.CurrentChartProperty.Legend = legend;
            }
            if (position < 0 || position > 3) position = 2;
            legend.Position = (Dock)position;
            if (align < 0 || align > 4) align = 1;
            legend.Alignment = (Alignment)align;
        }


        /// <summary>
        /// Set Chart Legend Marker
        /// </summary>
        /// <param name="shape"></param>
        public void SetChartLegendMarkerShape(int shape)
        {
            LegendProperty legend = server.CurrentChartProperty.Legend;
            if (legend == null)
            {
                legend = new LegendProperty();
                server.CurrentChartProperty.Legend = legend;
            }

            // Only shapes 21 to 27 are kept; anything else, including 20 itself, becomes 20.
            legend.Marker = (shape > 20 && shape <= 27 ? shape : 20);
        }

        public void SetChartLegendVisibility(bool bVisible)
        {
            LegendProperty legend = server.CurrentChartProperty.Legend;
            if (legend == null)
            {
                // Hiding a legend that does not exist returns without creating one.
                if (!bVisible) return;

                legend = new LegendProperty();
                server.CurrentChartProperty.Legend = legend;
            }

            legend.IsVisible = bVisible;
        }

        public void SetChartLegendSize(int size)
        {
            LegendProperty legend = server.CurrentChartProperty.Legend;
            if (legend == null)
            {
                // A size of 0 with no legend also creates nothing.
                if (size == 0) return;

                legend = new LegendProperty();
                server.CurrentChartProperty.Legend = legend;
            }

            legend.Width = size;
        }


        /// <summary>
        /// Set Chart X Axis Title
        /// </summary>
        public void SetChartAxisXTitle(string text)
        {
            server.CurrentChartProperty.AxisX.Title = text;
        }

        /// <summary>
        /// Set Chart Y Axis Title
        /// </summary>
        public void SetChartAxisYTitle(string text)
        {
            server.CurrentChartProperty.AxisY.Title = text;
        }

        /// <summary>
        /// Set Chart X Axis Title Font
        /// </summary>
        public void SetChartAxisXTitleFont(string family, double size, int style, int weight)
        {
            server.CurrentChartProperty.AxisX.TitleFont = new FontSetting(family, size, style, weight);
        }

        /// <summary>
        /// Set Chart Y Axis Title Font
        /// </summary>
        public void SetChartAxisYTitleFont(string family, double size, int style, int weight)
        {
            server.CurrentChartProperty.AxisY.TitleFont = new FontSetting(family, size, style, weight);
        }


        /// <summary>
        /// Set Chart X Axis Title Color
        /// </summary>
        public void SetChartAxisXTitleColor(string color)
        {
            server.CurrentChartProperty.AxisX.TitleColor = color;
        }

        /// <summary>
        /// Set Chart Y Axis Title Sub Color
        /// </summary>
        public void SetChartAxisYTitleColor(string color)
        {
            server.CurrentChartProperty.AxisY.TitleColor = color;
        }


        /// <summary>
        /// Set Chart X Axis Label Font
        /// </summary>
        public void SetChartAxisXLabelFont(string family, double size, int style, int weight)
        {
            server.CurrentChartProperty.AxisX.LabelFont = new FontSetting(family, size, style, weight);
        }

        /// <summary>
        /// Set Chart Y Axis Label Font
        /// </summary>
        public void SetChartAxisYLabelFont(string family, double size, int style, int weight)
        {
            server.CurrentChartProperty.AxisY.LabelFont = new FontSetting(family, size, style, weight);
        }

        /// <summary>
        /// Set Chart X Axis Label Color
        /// </summary>
        public void SetChartAxisXLabelColor(string color)
        {
            server.CurrentChartProperty.AxisX.LabelColor = color;
        }

        /// <summary>
        /// Set Chart Y Axis Label Color
        /// </summary>
        public void SetChartAxisYLabelColor(string color)
        {
            server.CurrentChartProperty.AxisY.LabelColor = color;
        }


        public void SetChartAxisXLabelVisibility(bool bVisible)
        {
            server.CurrentChartProperty.AxisX.IsLabelVisible = bVisible;
        }

        public void SetChartAxisYLabelVisibility(bool bVisible)
        {
            server.CurrentChartProperty.AxisY.IsLabelVisible = bVisible;
        }

        public void SetChartAxisXVisibility(bool bVisible)
        {
            server.CurrentChartProperty.AxisX.IsVisible = bVisible;
        }

        public void SetChartAxisYVisibility(bool bVisible)
        {
            server.CurrentChartProperty.AxisY.IsVisible = bVisible;
        }

        public void SetChartAxisXLayoutMode(int layoutMode)
        {
            server.CurrentChartProperty.AxisX.LayoutMode = layoutMode;
        }

        public void SetChartAxisXMinMaxValue(double min, double max, double step, int labelStep)
        {
            // Sets the X range first, then the label step, which has no Y counterpart.
            server.CurrentChartProperty.AxisX.SetMinMaxValue(min, max, step);
            server.CurrentChartProperty.AxisX.LabelStep = labelStep;
        }

        public void SetChartAxisYMinMaxValue(double min, double max, double step)
        {
            server.CurrentChartProperty.AxisY.SetMinMaxValue(min, max, step);
        }

        public void SetChartAxisXLabelAngle(int angle)
        {
            server.CurrentChartProperty.AxisX.LabelRotationAngle = angle;
        }

        public void SetChartAxisYLabelAngle(int angle)
        {
            server.CurrentChartProperty.AxisY.LabelRotationAngle = angle;
        }

        public void SetChartAxisXGridLineVisibility(bool bVisible)
        {
            server.CurrentChartProperty.AxisX.IsMajorGridLinesVisible = bVisible;
        }

        public void SetChartAxisYGridLineVisibility(bool bVisible)
        {
            server.CurrentChartProperty.AxisY.IsMajorGridLinesVisible = bVisible;
        }

        public void SetChartAxisXStripLineVisibility(bool bVisible)
        {
            server.CurrentChartProperty.AxisX.IsStripLinesVisible = bVisible;
        }

        public void SetChartAxisYStripLineVisibility(bool bVisible)
        {
            server.CurrentChartProperty.AxisY.IsStripLinesVisible = bVisible;
        }

        public void SetChartAxisXGridLineStyle(string color, int style, int thickness)
        {
            var gridLine = server.CurrentChartProperty.AxisX.GridLine;
            if (gridLine == null)
            {
                gridLine = new LineProperty();
                server.CurrentChartProperty.AxisX.GridLine = gridLine;
            }

            // Styles outside 0..4 become 0 before the cast to LineStyle. Thickness and color are
            // passed on unchecked, and the three other line-style setters below follow the same
            // rule.
            if (style < 0 || style > 4) style = 0;

            gridLine.Color = color;
            gridLine.LineStyle = (LineStyle)style;
            gridLine.Thickness = thickness;
        }

        public void SetChartAxisYGridLineStyle(string color, int style, int thickness)
        {
            var gridLine = server.CurrentChartProperty.AxisY.GridLine;
            if (gridLine == null)
            {
                gridLine = new LineProperty();
                server.CurrentChartProperty.AxisY.GridLine = gridLine;
            }

            if (style < 0 || style > 4) style = 0;

            gridLine.Color = color;
            gridLine.LineStyle = (LineStyle)style;
            gridLine.Thickness = thickness;
        }

        public void SetChartAxisXAxisLineStyle(string color, int style, int thickness)
        {
            var axisLine = server.CurrentChartProperty.AxisX.AxisLine;
            if (axisLine == null)
            {
                axisLine = new LineProperty();
                server.CurrentChartProperty.AxisX.AxisLine = axisLine;
            }

            if (style < 0 || style > 4) style = 0;

            axisLine.Color = color;
            axisLine.LineStyle = (LineStyle)style;
            axisLine.Thickness = thickness;
        }

        public void SetChartAxisYAxisLineStyle(string color, int style, int thickness)
        {
            var axisLine = server.CurrentChartProperty.AxisY.AxisLine;
            if (axisLine == null)
            {
                axisLine = new LineProperty();
                server.CurrentChartProperty.AxisY.AxisLine = axisLine;
            }

            if (style < 0 || style > 4) style = 0;

            axisLine.Color = color;
            axisLine.LineStyle = (LineStyle)style;
            axisLine.Thickness = thickness;
        }

        public void SetChartAxisXLabelFormat(string format)
        {
            server.CurrentChartProperty.AxisX.LabelFormat = format;
        }

        public void SetChartAxisYLabelFormat(string format)
        {
            server.CurrentChartProperty.AxisY.LabelFormat = format;
        }

        public void SetChartAxisYLogarithm(int num)
        {
            server.CurrentChartProperty.AxisY.LogarithmBase = num;
        }

        public void SetChartAxisYLabelWidth(int width)
        {
            server.CurrentChartProperty.AxisY.LabelSize = width;
        }


        /// <summary>
        /// Set Chart Background color
        /// </summary>
        public void SetChartBackground(string color)
        {
            server.CurrentChartProperty.Background = color;
        }


        public void SetChartEnableAnimations(bool bEnable)
        {
            server.CurrentChartProperty.EnableAnimations = bEnable;
        }

        /// <summary>
        /// Returns the value from AddAnnotation, which SetCustomLineLabel takes as its index. Style
        /// is applied only when it is in 0..4, and thickness only when positive. Otherwise the
        /// annotation keeps the values its constructor gave.
        /// </summary>
        public int AddCustomXLineToChart(double value, string color, int style, int thickness)
        {
            AnnotationProperty annot = new AnnotationProperty(AnnotationType.Line);
            annot.XValue1 = value;
            annot.Color = color;
            if (style > -1 && style < 5)
            {
                annot.LineStyle = (LineStyle)style;
            }
            if (thickness > 0)
            {
                annot.Thickness = thickness;
            }

            return server.CurrentChartProperty.AddAnnotation(annot);
        }

        /// <summary>
        /// Same as the X version, but the value is a Y position.
        /// </summary>
        public int AddCustomYLineToChart(double value, string color, int style, int thickness)
        {
            AnnotationProperty annot = new AnnotationProperty(AnnotationType.Line);
            annot.YValue1 = value;
            annot.Color = color;
            if (style > -1 && style < 5)
            {
                annot.LineStyle = (LineStyle)style;
            }
            if (thickness > 0)
            {
                annot.Thickness = thickness;
            }

            return server.CurrentChartProperty.AddAnnotation(annot);
        }

        public void SetCustomLineLabel(int index, string text, string family, double size, int style, int weight)
        {
            var annot = server.CurrentChartProperty.GetAnnotation(index);
            if (annot != null)
            {
                // A null or empty text clears the label and leaves the font untouched. A non-empty
                // text sets both label and font.
                if (!string.IsNullOrEmpty(text))
                {
                    annot.Label = text;
                    annot.LabelFont = new FontSetting(family, size, style, weight);
                }
                else
                {
                    annot.Label = null;
                }
            }
        }

        public void AddMarkedZoneToChart(double startY, double endY, double startX, double endX, string color)
        {
            AnnotationProperty annot = new AnnotationProperty(AnnotationType.Band);
            annot.Color = color;
            // Each bound is set only when it is a number and not the extreme double value. NaN or
            // Double.MinValue for a start, or NaN or Double.MaxValue for an end, leaves that side
            // unset. The value AddAnnotation returns is discarded.
            if (!Double.IsNaN(startY) && startY > Double.MinValue)
            {
                annot.YValue1 = startY;
            }
            if (!Double.IsNaN(endY) && endY < Double.MaxValue)
            {
                annot.YValue2 = endY;
            }
            if (!Double.IsNaN(startX) && startX > Double.MinValue)
            {
                annot.XValue1 = startX;
            }
            if (!Double.IsNaN(endX) && endX < Double.MaxValue)
            {
                annot.XValue2 = endX;
            }
            server.CurrentChartProperty.AddAnnotation(annot);
        }

        public void ClearAnnotations()
        {
            server.CurrentChartProperty.ClearAnnotations();
        }

        public void ClearDataSeries()
        {
            server.CurrentChartProperty.ClearDataSeries();
        }

        /// <summary>
        /// The integer is cast straight to SeriesType, and the value returned is the one from
        /// AddDataSeries.
        /// </summary>
        public int AddDataSeriesToChart(int type)
        {
            return server.CurrentChartProperty.AddDataSeries(new SeriesProperty((SeriesType)type));
        }

        public int AddStackedSeriesToChart(int type, string groupName)
        {
            return server.CurrentChartProperty.AddDataSeries(new SeriesProperty((SeriesType)type)
            {
                GroupName = groupName,
            });
        }

        public int AddDataSeriesToChartEx(int type, string legend,
            bool bShowLabel,
            string labelFormat,
            bool bShowTooltip,
            string tooltipFormat,
            bool bShareAxisY,
            string groupName)
        {
            return server.CurrentChartProperty.AddDataSeries(new SeriesProperty((SeriesType)type)
            {
                LegendLabel = legend,
                ShowItemLabel = bShowLabel,
                ItemLabelFormat = labelFormat,
                ShowTooltip = bShowTooltip,
                TooltipFormat = tooltipFormat,
                SharePrimaryAxisY = bShareAxisY,
                GroupName = groupName,
            });
        }

        /// <summary>
        /// An index for which GetSeriesProperty returns null is ignored. When markers are hidden,
        /// the stored marker shape is left unchanged.
        /// </summary>
        public void SetChartSeriesPointMarker(int index, bool bShowMarker, int marker)
        {
            var ser = server.GetSeriesProperty(index);
            if (ser != null)
            {
                ser.ShowPointMarks = bShowMarker;
                if (bShowMarker)
                {
                    ser.Marker = marker;
                }
            }
        }

        public void SetChartSeriesColor(int index, string color)
        {
            var ser = server.GetSeriesProperty(index);
            if (ser != null)
            {
                ser.Color = color;
            }
        }

        public void SetChartSeriesStatLines(int index, int statLine)
        {
            var ser = server.GetSeriesProperty(index);
            if (ser != null)
            {
                ser.StatLines = (StatLine)statLine;
            }
        }

        /// <summary>
        /// statLine is a bit mask in which bit n styles StatProperties[n], so statLine 5 (binary
        /// 101) styles slots 0 and 2. The bits are added to the series' StatLines only when none of
        /// them is set yet; with StatLines 1 and statLine 3, nothing is added. Invalid styles
        /// become 0.
        /// </summary>
        public void SetChartStatLineStyle(int index, int statLine, string color, int style, int thickness)
        {
            var ser = server.GetSeriesProperty(index);
            if (ser != null)
            {
                var statProps = ser.StatProperties;
                if (statProps == null)
                {
                    statProps = new LineProperty[5];
                    ser.StatProperties = statProps;
                }

                if (((int)ser.StatLines & statLine) == 0)
                {
                    ser.StatLines |= (StatLine)statLine;
                }

                if (style < 0 || style > 4) style = 0;
                // The loop stops after five bits or when no set bits remain, so bits above the
                // fifth are ignored.
                for (int bitmask = statLine, lineIndex = 0; bitmask != 0 && lineIndex < 5; bitmask = bitmask >> 1, lineIndex++)
                {
                    if ((bitmask & 1) != 0)
                    {
                        var prop = statProps[lineIndex];
                        if (prop == null)
                        {
                            statProps[lineIndex] = prop = new LineProperty();
                        }

                        prop.Color = color;
                        prop.LineStyle = (LineStyle)style;
                        prop.Thickness = thickness;
                    }
                }
            }
        }

        public void SetChartStatLineLabel(int index, int statLine, string color, string family, double size, int style, int weight)
        {
            // Masks 0 and values above 3 return at once. Value 1 labels slot 0, value 2 labels
            // slot 1, and 3 labels both.
            if (statLine == 0 || statLine > 3) return;
            var ser = server.GetSeriesProperty(index);
            if (ser != null)
            {
                var statProps = ser.StatProperties;
                if (statProps == null)
                {
                    statProps = new LineProperty[5];
                    ser.StatProperties = statProps;
                }

                if (((int)ser.StatLines & statLine) == 0)
                {
                    ser.StatLines |= (StatLine)statLine;
                }
                if (style < 0 || style > 4) style = 0;

                if ((statLine & 1) != 0)
                {
                    var prop = statProps[0];
                    if (prop == null)
                    {
                        statProps[0] = prop = new LineProperty();
                    }
                    prop.LabelFont = new FontSetting(family, size, style, weight);
                    prop.LabelFont.Color = color;
                }

                if ((statLine & 2) != 0)
                {
                    var prop = statProps[1];
                    if (prop == null)
                    {
                        statProps[1] = prop = new LineProperty();
                    }
                    prop.LabelFont = new FontSetting(family, size, style, weight);
                    prop.LabelFont.Color = color;
                }
            }
        }

        /// <summary>
        /// These wrappers forward either numeric X values or string categories, never both. The 2
        /// and 4 variants match the SetChartData2 and SetChartData4 calls that SetChartRandomData
        /// picks by RequiredElements.
        /// </summary>
        public void SetChartData(int index, int points, double[] YValues, double[] XValues)
        {
            this.server.SetChartData(index, points, YValues, XValues, null);
        }

        public void SetChartDataWithXCategory(int index, int points, double[] YValues, string[] XCategories)
        {
            this.server.SetChartData(index, points, YValues, null, XCategories);
        }

        public void SetChartData2(int index, int points, double[] YValues1, double[] YValues2, double[] XValues)
        {
            this.server.SetChartData2(index, points, YValues1, YValues2, XValues, null);
        }

        public void SetChartDataWithXCategory2(int index, int points, double[] YValues1, double[] YValues2, string[] XCategories)
        {
            this.server.SetChartData2(index, points, YValues1, YValues2, null, XCategories);
        }

        public void SetChartData4(int index, int points, double[] YValues1, double[] YValues2, double[] YValues3, double[] YValues4, double[] XValues)
        {
            this.server.SetChartData4(index, points, YValues1, YValues2, YValues3, YValues4, XValues, null);
        }

        public void SetChartDataWithXCategory4(int index, int points, double[] YValues1, double[] YValues2, double[] YValues3, double[] YValues4, string[] XCategories)
        {
            this.server.SetChartData4(index, points, YValues1, YValues2, YValues3, YValues4, null, XCategories);
        }

        /// <summary>
        /// Draws from the server's current configuration and data, unlike Draw, which first
        /// rebuilds the chart from this object's properties.
        /// </summary>
        public void DrawChart()
        {
            server.DrawChart();
        }

        public void ClearChart()
        {
            server.Clear();
        }

        /// <summary>
        /// Writes straight into the current chart's Zoom object, which must already exist, or the
        /// first assignment throws.
        /// </summary>
        public void SetChartZoomScroll(int threshold, double minZoomRange, double rangeStart, double rangeEnd, int mode)
        {
            ZoomScrollProperty prop = this.server.CurrentChartProperty.Zoom;
            prop.Threshold = threshold;
            prop.MinZoomRange = minZoomRange;
            prop.RangeStart = rangeStart;
            prop.RangeEnd = rangeEnd;
            prop.Mode = mode;
        }

        public bool SaveChartAs(string fileName, int type)
        {
            // type is cast straight to ExportType, and the result is the server's.
            return server.SaveAs(fileName, (ExportType)type);
        }

        public void PrintChart()
        {
            this.server.Print();           
        }

        /// <summary>
        /// Returns the server's id for the text, the kind of id MoveText, RotateText, RemoveText
        /// and ShowText take.
        /// </summary>
        public int DrawText(string text, double left, double top, string color, string family, double size, int style, int weight)
        {
            return this.server.DrawText(text, left, top, color, new FontSetting(family, size, style, weight));
        }

        public void MoveText(int id, double left, double top)
        {
            this.server.MoveText(id, left, top);
        }

        public void RotateText(int id, double angle)
        {
            this.server.RotateText(id, angle);
        }

        public void RemoveText(int id)
        {
            this.server.RemoveText(id);
        }

        public void ShowText(int id, bool bShow)
        {
            this.server.ShowText(id, bShow);
        }

        public void SetMinMaxBarWidth(double min, double max)
        {
            this.server.CurrentChartProperty.MinBarWidth = min;
            this.server.CurrentChartProperty.MaxBarWidth = max;
        }

        public void SetChartSeriesEmptyPointBehavior(int index, int behavior)
        {
            var ser = this.server.GetSeriesProperty(index);
            if (ser != null)
            {
                ser.EmptyPointBehavior = behavior;
            }
        }


        public void SetChartSampling(int threshold, int function)
        {
            this.server.CurrentChartProperty.SamplingThreshold = threshold;
            this.server.CurrentChartProperty.SamplingFunction = function;
        }

        /// <summary>
        /// Shapes above 20 are shifted down by 20, so 23 and 3 give the same shape, and lower
        /// becomes the mark's Threshold. The over-mark setter below uses the same shape rule.
        /// </summary>
        public void SetChartSeriesUnderPointMark(int index, double lower, int shape, string color)
        {
            var ser = this.server.GetSeriesProperty(index);
            if (ser != null)
            {
                ser.UnderMark = new PointMarkStyle()
                {
                    Shape = (shape > 20 ? shape-20 : shape),
                    FillColor = color,
                    Threshold = lower,
                };
            }
        }

        public void SetChartSeriesOverPointMark(int index, double upper, int shape, string color)
        {
            var ser = this.server.GetSeriesProperty(index);
            if (ser != null)
            {
                ser.OverMark = new PointMarkStyle()
                {
                    Shape = (shape > 20 ? shape - 20 : shape),
                    FillColor = color,
                    Threshold = upper,
                };
            }
        }

        // Multiple chart area
        public int AddChartArea(int X, int Y, double width, double height)
        {
            // Width and height size the new area, and the server's result for AddChart is passed
            // back.
            return server.AddChart(new ChartProperty()
            {
                Width = width,
                Height = height,
            });
        }

        /// <summary>
        /// A stacked area sets only a height and has IsShareXAxis switched on.
        /// </summary>
        public int AddStackedChartArea(double height)
        {
            return server.AddChart(new ChartProperty()
            {
                Height = height,
                IsShareXAxis = true,
            });
        }

        /// <summary>
        /// SetChartRandomData relies on a false result here to stop walking areas.
        /// </summary>
        public bool SetCurrentChartArea(int index)
        {
            return server.SetCurrentChartArea(index);
        }


        #endregion
    }
}
