// Stand-in for the chart engine Elmerio.TD.GraphicsServer (outside code no registry serves): called
// members only, written from the callers. It keeps the chart areas, series, data and texts it is
// given, exports the element as an image and prints it; it draws no chart of its own.
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using System.Xml.Serialization;
using Elmerio.TD.Runtime.Wpf.Emulation;

namespace Elmerio.TD.GraphicsServer
{
    public enum DrawMode { None = 0, Draw = 1, Redraw = 2 }
    public enum AnnotationType { Line, Band }
    public enum SeriesType { None, Bar, Line, Area, Pie, Point, Stock, Candle, Range }
    public enum ExportType { None, Png, Jpeg, Bmp, Gif, Tiff }

    [Flags]
    public enum StatLine { None = 0, Mean = 1, Min = 2, Max = 4, StdDev = 8, Trend = 16 }

    /// <summary>A font as family, size in points, SAL style bits and weight.</summary>
    public class FontSetting
    {
        public FontSetting() { }
        public FontSetting(string family, double size, int style) : this(family, size, style, 400) { }
        public FontSetting(string family, double size, int style, int weight)
        {
            FontFamily = family;
            FontSize = size;
            Style = style;
            Weight = weight;
        }

        public string FontFamily { get; set; }
        public double FontSize { get; set; }
        public int Style { get; set; }
        public int Weight { get; set; }
        public string Color { get; set; }

        public QGFont ToQGFont()
        {
            return new QGFont { Name = FontFamily, Size = (int)FontSize, Style = Style };
        }
    }

    /// <summary>A font as the legacy graph control numbers it.</summary>
    public class QGFont
    {
        public string Name { get; set; }
        public int Size { get; set; }
        public int Style { get; set; }
    }

    /// <summary>The legacy graph type and style of a series.</summary>
    public class QGTypeStyle
    {
        public int Type { get; set; }
        public int Style { get; set; }
    }

    /// <summary>The axis settings as the legacy graph control numbers them.</summary>
    public class QGAxis
    {
        public int Labels { get; set; }
        public int Style { get; set; }
        public int LineStyle { get; set; }
        public int LeftColor { get; set; }
        public int BottomColor { get; set; }
        public int LabelColor { get; set; }
        public int AxisColor { get; set; }
        public int GridColor { get; set; }
        public string LeftTitle { get; set; }
        public string BottomTitle { get; set; }
    }

    public class LineProperty
    {
        public string Color { get; set; }
        public LineStyle LineStyle { get; set; }
        public int Thickness { get; set; } = 1;
        public FontSetting LabelFont { get; set; }
    }

    public class PointMarkStyle
    {
        public int Shape { get; set; }
        public string FillColor { get; set; }
        public double Threshold { get; set; }
    }

    public class ZoomScrollProperty
    {
        public int Threshold { get; set; }
        public double MinZoomRange { get; set; }
        public double RangeStart { get; set; }
        public double RangeEnd { get; set; }
        public int Mode { get; set; }
    }

    public class TitleProperty
    {
        public TitleProperty() { }
        public TitleProperty(string text) { Text = text; }
        public string Text { get; set; }
        public FontSetting Font { get; set; }
        public string Foreground { get; set; }
        public string Background { get; set; }

        public void SetColor(int fore, int back)
        {
            Foreground = ColorText.Of(fore);
            Background = ColorText.Of(back);
        }
    }

    public class LegendProperty
    {
        public LegendProperty() : this(2) { }
        /// <summary>A legend at the legacy position: 0 top, 1 left, 2 bottom, 3 right.</summary>
        public LegendProperty(int legendPos) { Position = (Dock)legendPos; IsVisible = true; }
        public Dock Position { get; set; }
        public Alignment Alignment { get; set; }
        public FontSetting Font { get; set; }
        public string Foreground { get; set; }
        public string Background { get; set; }
        public bool IsVisible { get; set; }
        public int Marker { get; set; }
        public int Width { get; set; }

        public int ToLegendPos() { return (int)Position; }
    }

    public class AnnotationProperty
    {
        public AnnotationProperty() { }
        public AnnotationProperty(AnnotationType type) { Type = type; XValue1 = XValue2 = YValue1 = YValue2 = double.NaN; }
        public AnnotationType Type { get; set; }
        public double XValue1 { get; set; }
        public double XValue2 { get; set; }
        public double YValue1 { get; set; }
        public double YValue2 { get; set; }
        public string Color { get; set; }
        public LineStyle LineStyle { get; set; }
        public int Thickness { get; set; } = 1;
        public string Label { get; set; }
        public FontSetting LabelFont { get; set; }
    }

    /// <summary>An axis: titles, labels, range and lines.</summary>
    public class AxisProperty
    {
        public string Title { get; set; }
        public FontSetting TitleFont { get; set; }
        public string TitleColor { get; set; }
        public FontSetting LabelFont { get; set; }
        public string LabelColor { get; set; }
        public string LabelFormat { get; set; }
        public bool IsLabelVisible { get; set; } = true;
        public bool IsVisible { get; set; } = true;
        public bool IsMajorGridLinesVisible { get; set; }
        public bool IsStripLinesVisible { get; set; }
        public int LayoutMode { get; set; }
        public int LabelStep { get; set; }
        public double LabelRotationAngle { get; set; }
        public int LogarithmBase { get; set; }
        public int LabelSize { get; set; }
        public LineProperty GridLine { get; set; }
        public LineProperty AxisLine { get; set; }
        public bool EnableRange { get; set; }
        public double MinValue { get; set; }
        public double MaxValue { get; set; }
        public double Step { get; set; }
        public int StepCount { get; set; }

        public void SetMinMaxValue(double min, double max, double step)
        {
            EnableRange = true;
            MinValue = min;
            MaxValue = max;
            Step = step;
            StepCount = step > 0 ? (int)Math.Round((max - min) / step) : 0;
        }
    }

    /// <summary>A data series: its type, look and values.</summary>
    public class SeriesProperty
    {
        public SeriesProperty() { }
        public SeriesProperty(SeriesType type) { Type = type; }

        public SeriesType Type { get; set; }
        public int GraphType { get; set; }
        public int GraphStyle { get; set; }
        public int NumSets { get; set; } = 1;
        public int NumPoints { get; set; }
        public StatLine StatLines { get; set; }
        public LineProperty[] StatProperties { get; set; }
        public bool ShowItemLabel { get; set; }
        public string ItemLabelFormat { get; set; }
        public bool ShowTooltip { get; set; }
        public string TooltipFormat { get; set; }
        public string LegendLabel { get; set; }
        public string GroupName { get; set; }
        public bool SharePrimaryAxisY { get; set; } = true;
        public bool IsHorizontal { get; set; }
        public bool ShowPointMarks { get; set; }
        public int Marker { get; set; }
        public string Color { get; set; }
        public int EmptyPointBehavior { get; set; }
        public PointMarkStyle UnderMark { get; set; }
        public PointMarkStyle OverMark { get; set; }
        [XmlIgnore]
        public double[][] Values { get; set; }
        [XmlIgnore]
        public object[] XValues { get; set; }

        /// <summary>How many values each point of the series takes: 4 for stock and candle, 2 for a range.</summary>
        public int RequiredElements
        {
            get { return Type == SeriesType.Stock || Type == SeriesType.Candle ? 4 : Type == SeriesType.Range ? 2 : 1; }
        }

        /// <summary>The series of a legacy graph type and style.</summary>
        public static SeriesProperty CreateSeriesProperty(int graphType, int graphStyle)
        {
            var types = new[] { SeriesType.Bar, SeriesType.Bar, SeriesType.Pie, SeriesType.Bar, SeriesType.Area, SeriesType.Line, SeriesType.Line, SeriesType.Point };
            return new SeriesProperty(graphType >= 0 && graphType < types.Length ? types[graphType] : SeriesType.Bar)
            {
                GraphType = graphType,
                GraphStyle = graphStyle,
                IsHorizontal = graphType == 1,
            };
        }

        public QGTypeStyle ToQGTypeStyle()
        {
            return new QGTypeStyle { Type = GraphType, Style = GraphStyle };
        }

        public void SetColor(int color) { Color = ColorText.Of(color); }
        public void SetMarkerShape(int shape) { Marker = shape; ShowPointMarks = shape != 0; }
    }

    /// <summary>One chart area.</summary>
    public class ChartProperty
    {
        public ChartProperty()
        {
            AxisX = new AxisProperty();
            AxisY = new AxisProperty();
            Series = new List<SeriesProperty>();
            Annotations = new List<AnnotationProperty>();
            Zoom = new ZoomScrollProperty();
        }

        public double Width { get; set; }
        public double Height { get; set; }
        public TitleProperty Title { get; set; }
        public LegendProperty Legend { get; set; }
        public FontSetting Font { get; set; }
        public string Background { get; set; }
        public int DrawStyle { get; set; }
        public bool HasLabel { get; set; } = true;
        public bool HasLegend { get; set; } = true;
        public bool IsShareXAxis { get; set; }
        public bool EnableAnimations { get; set; }
        public int[] ColorData { get; set; }
        public int[] SymbolData { get; set; }
        public AxisProperty AxisX { get; set; }
        public AxisProperty AxisY { get; set; }
        public List<SeriesProperty> Series { get; set; }
        public List<AnnotationProperty> Annotations { get; set; }
        public ZoomScrollProperty Zoom { get; set; }
        public double MinBarWidth { get; set; }
        public double MaxBarWidth { get; set; }
        public int SamplingThreshold { get; set; }
        public int SamplingFunction { get; set; }
        public int Labels { get; set; }
        public int GridStyle { get; set; }
        public int GridColor { get; set; }
        public int GridLineStyle { get; set; }
        public int LeftColor { get; set; }
        public int BottomColor { get; set; }
        public int LabelColor { get; set; }
        public int AxisColor { get; set; }

        [XmlIgnore]
        public SeriesProperty PrimarySeries
        {
            get { return Series.Count > 0 ? Series[0] : null; }
            set { if (Series.Count > 0) Series[0] = value; else Series.Add(value); }
        }

        [XmlIgnore]
        public SeriesProperty SecondarySeries
        {
            get { return Series.Count > 1 ? Series[1] : null; }
            set
            {
                if (Series.Count == 0) Series.Add(null);
                if (Series.Count > 1) Series[1] = value; else Series.Add(value);
            }
        }

        public void SetColor(int background) { Background = ColorText.Of(background); }

        public void SetAxisProperties(int labels, int gridStyle, int gridColor, int gridLineStyle)
        {
            Labels = labels;
            GridStyle = gridStyle;
            GridColor = gridColor;
            GridLineStyle = gridLineStyle;
            AxisX.IsLabelVisible = AxisY.IsLabelVisible = labels != 0;
            AxisY.IsMajorGridLinesVisible = gridStyle != 0;
        }

        /// <summary>Sets the titles; a horizontal chart swaps the axes.</summary>
        public void SetAxisTitles(string leftTitle, string bottomTitle, bool horizontal)
        {
            (horizontal ? AxisX : AxisY).Title = leftTitle;
            (horizontal ? AxisY : AxisX).Title = bottomTitle;
        }

        public void SetAxisColors(int left, int bottom, int label, int axis, bool horizontal)
        {
            LeftColor = left;
            BottomColor = bottom;
            LabelColor = label;
            AxisColor = axis;
            (horizontal ? AxisX : AxisY).TitleColor = ColorText.Of(left);
            (horizontal ? AxisY : AxisX).TitleColor = ColorText.Of(bottom);
            AxisX.LabelColor = AxisY.LabelColor = ColorText.Of(label);
        }

        public QGAxis GetQGAxis()
        {
            return new QGAxis
            {
                Labels = Labels, Style = GridStyle, LineStyle = GridLineStyle, LeftColor = LeftColor, BottomColor = BottomColor,
                LabelColor = LabelColor, AxisColor = AxisColor, GridColor = GridColor, LeftTitle = AxisY.Title, BottomTitle = AxisX.Title,
            };
        }

        public int AddAnnotation(AnnotationProperty annotation)
        {
            Annotations.Add(annotation);
            return Annotations.Count - 1;
        }

        public AnnotationProperty GetAnnotation(int index)
        {
            return index >= 0 && index < Annotations.Count ? Annotations[index] : null;
        }

        public void ClearAnnotations() { Annotations.Clear(); }
        public void ClearDataSeries() { Series.Clear(); }

        public int AddDataSeries(SeriesProperty series)
        {
            Series.Add(series);
            return Series.Count - 1;
        }

        /// <summary>A chart described as XML: a serialised ChartProperty.</summary>
        public static ChartProperty DeserializeData(string xml)
        {
            using (var reader = new StringReader(xml))
                return (ChartProperty)new XmlSerializer(typeof(ChartProperty)).Deserialize(reader);
        }
    }

    public class ChartClickedEvents : EventArgs
    {
        public int ClickedItem { get; set; }
        public int SeriesIndex { get; set; }
    }

    internal static class ColorText
    {
        /// <summary>A SAL colour number (red in the low byte) as #RRGGBB.</summary>
        public static string Of(int color)
        {
            return string.Format("#{0:X2}{1:X2}{2:X2}", color & 0xFF, (color >> 8) & 0xFF, (color >> 16) & 0xFF);
        }
    }

    /// <summary>The chart element: the chart areas and their data, and free texts placed on it.</summary>
    public class GraphicsServer : Border
    {
        private readonly List<ChartProperty> areas = new List<ChartProperty> { new ChartProperty() };
        private readonly Dictionary<int, TextBlock> texts = new Dictionary<int, TextBlock>();
        private readonly Canvas canvas = new Canvas();
        private int current;
        private int nextText;

        public GraphicsServer()
        {
            Child = canvas;
        }

        public event EventHandler<ChartClickedEvents> OnChartClicked;

        /// <summary>The first chart area; setting it replaces all areas with this one.</summary>
        public ChartProperty ChartProperty
        {
            get { return areas[0]; }
            set
            {
                areas.Clear();
                areas.Add(value ?? new ChartProperty());
                current = 0;
            }
        }

        public ChartProperty CurrentChartProperty { get { return areas[current]; } }

        public int AddChart(ChartProperty chart)
        {
            areas.Add(chart);
            return areas.Count - 1;
        }

        /// <summary>Makes the area current; false when there is no such area.</summary>
        public bool SetCurrentChartArea(int index)
        {
            if (index < 0 || index >= areas.Count) return false;
            current = index;
            return true;
        }

        /// <summary>The series of the index: the area in the high bits, the series in the low 8.</summary>
        public SeriesProperty GetSeriesProperty(int index)
        {
            int area = index >> 8, series = index & 0xFF;
            if (area >= areas.Count || series >= areas[area].Series.Count) return null;
            return areas[area].Series[series];
        }

        private int drawMode = (int)DrawMode.Draw;

        /// <summary>How the next draw goes: see DrawMode.</summary>
        public void SetDrawMode(int mode) { drawMode = mode; }
        public void ConfigureChart() { DrawChart(); }

        /// <summary>Draws the chart again, unless the draw mode holds drawing back.</summary>
        public void DrawChart()
        {
            if (drawMode != (int)DrawMode.None)
                InvalidateVisual();
        }

        public void Clear()
        {
            areas.Clear();
            areas.Add(new ChartProperty());
            current = 0;
            texts.Clear();
            canvas.Children.Clear();
        }

        /// <summary>Gives the series of the area their values, one row of YPoints a set.</summary>
        public void UpdateChartData(int seriesIndex, int sets, int points, double[,] yPoints, double[,] xPoints, string[,] dataLabels, string[] labels, string[] legends)
        {
            var series = seriesIndex < CurrentChartProperty.Series.Count ? CurrentChartProperty.Series[seriesIndex] : null;
            if (series == null || yPoints == null) return;
            series.NumSets = sets;
            series.NumPoints = points;
            series.Values = new double[sets][];
            for (int s = 0; s < sets && s < yPoints.GetLength(0); s++)
            {
                series.Values[s] = new double[points];
                for (int p = 0; p < points && p < yPoints.GetLength(1); p++)
                    series.Values[s][p] = yPoints[s, p];
            }
            series.XValues = labels;
        }

        private void SetData(int index, int points, double[][] values, double[] xValues, string[] xCategories)
        {
            var series = GetSeriesProperty(index);
            if (series == null) return;
            series.NumPoints = points;
            series.Values = values;
            series.XValues = xCategories != null ? (object[])xCategories : xValues == null ? null : Array.ConvertAll(xValues, v => (object)v);
        }

        public void SetChartData(int index, int points, double[] y, double[] x, string[] xCategories)
        {
            SetData(index, points, new[] { y }, x, xCategories);
        }

        public void SetChartData2(int index, int points, double[] y1, double[] y2, double[] x, string[] xCategories)
        {
            SetData(index, points, new[] { y1, y2 }, x, xCategories);
        }

        public void SetChartData4(int index, int points, double[] y1, double[] y2, double[] y3, double[] y4, double[] x, string[] xCategories)
        {
            SetData(index, points, new[] { y1, y2, y3, y4 }, x, xCategories);
        }

        /// <summary>Places a text on the chart; returns its id.</summary>
        public int DrawText(string text, double left, double top, string color, FontSetting font)
        {
            var block = new TextBlock { Text = text };
            if (!string.IsNullOrEmpty(color))
                block.Foreground = (Brush)new BrushConverter().ConvertFromString(color);
            if (font != null)
            {
                if (!string.IsNullOrEmpty(font.FontFamily)) block.FontFamily = new FontFamily(font.FontFamily);
                if (font.FontSize > 0) block.FontSize = font.FontSize * 96.0 / 72.0;
                block.FontWeight = FontWeight.FromOpenTypeWeight(Math.Max(1, Math.Min(999, font.Weight)));
            }
            Canvas.SetLeft(block, left);
            Canvas.SetTop(block, top);
            canvas.Children.Add(block);
            texts[++nextText] = block;
            return nextText;
        }

        public void MoveText(int id, double left, double top)
        {
            TextBlock block;
            if (!texts.TryGetValue(id, out block)) return;
            Canvas.SetLeft(block, left);
            Canvas.SetTop(block, top);
        }

        public void RotateText(int id, double angle)
        {
            TextBlock block;
            if (texts.TryGetValue(id, out block)) block.RenderTransform = new RotateTransform(angle);
        }

        public void RemoveText(int id)
        {
            TextBlock block;
            if (!texts.TryGetValue(id, out block)) return;
            canvas.Children.Remove(block);
            texts.Remove(id);
        }

        public void ShowText(int id, bool show)
        {
            TextBlock block;
            if (texts.TryGetValue(id, out block)) block.Visibility = show ? Visibility.Visible : Visibility.Hidden;
        }

        /// <summary>Writes the element as an image file of the type; false when it cannot.</summary>
        public bool SaveAs(string fileName, ExportType type)
        {
            int w = (int)ActualWidth, h = (int)ActualHeight;
            if (w <= 0 || h <= 0) return false;
            var bitmap = new RenderTargetBitmap(w, h, 96, 96, PixelFormats.Pbgra32);
            bitmap.Render(this);
            BitmapEncoder encoder = type == ExportType.Jpeg ? new JpegBitmapEncoder() : type == ExportType.Bmp ? new BmpBitmapEncoder()
                : type == ExportType.Gif ? new GifBitmapEncoder() : type == ExportType.Tiff ? (BitmapEncoder)new TiffBitmapEncoder() : new PngBitmapEncoder();
            encoder.Frames.Add(BitmapFrame.Create(bitmap));
            using (var stream = File.Create(fileName))
                encoder.Save(stream);
            return true;
        }

        public void Print()
        {
            var dialog = new PrintDialog();
            if (dialog.ShowDialog() == true)
                dialog.PrintVisual(this, "Chart");
        }

        protected override void OnMouseLeftButtonUp(System.Windows.Input.MouseButtonEventArgs e)
        {
            base.OnMouseLeftButtonUp(e);
            if (OnChartClicked != null)
                OnChartClicked(this, new ChartClickedEvents { ClickedItem = -1, SeriesIndex = -1 });
        }
    }
}
