// Stand-in for the WinForms RulerControl shown above the rich text box (outside code no registry
// serves): called members only, written from the callers. It draws a plain ruler.
using System.Drawing;
using System.Windows.Forms;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    public enum enumOrientation { Horizontal, Vertical }
    public enum enumRulerAlignment { Top_Left, Middle, Bottom_Right }
    public enum enumScaleMode { Points, Pixels, Centimetres, Inches, Millimetres, Proportional }

    /// <summary>A ruler: a major mark each MajorInterval, split into Divisions minor marks.</summary>
    public class RulerControl : Control
    {
        public int DivisionMarkFactor { get; set; } = 5;
        public int Divisions { get; set; } = 10;
        public int MajorInterval { get; set; } = 1;
        public int MiddleMarkFactor { get; set; } = 3;
        public enumOrientation Orientation { get; set; }
        public enumRulerAlignment RulerAlignment { get; set; }
        public enumScaleMode ScaleMode { get; set; }
        public double StartValue { get; set; }
        public bool VerticalNumbers { get; set; }
        public double ZoomFactor { get; set; } = 1;

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            // One major interval spans an inch of screen at zoom 1.
            double major = e.Graphics.DpiX * MajorInterval * ZoomFactor;
            double step = major / System.Math.Max(1, Divisions);
            bool horizontal = Orientation == enumOrientation.Horizontal;
            int length = horizontal ? Width : Height;
            int depth = horizontal ? Height : Width;
            using (var pen = new Pen(ForeColor))
            using (var brush = new SolidBrush(ForeColor))
            {
                for (int i = 0; i * step < length; i++)
                {
                    float at = (float)(i * step);
                    int mark = i % Divisions == 0 ? depth / 2
                        : (i * 2 % Divisions == 0 ? depth / MiddleMarkFactor : depth / DivisionMarkFactor);
                    if (horizontal) e.Graphics.DrawLine(pen, at, depth - mark, at, depth);
                    else e.Graphics.DrawLine(pen, depth - mark, at, depth, at);
                    if (i % Divisions == 0)
                    {
                        string text = (StartValue + i / Divisions * MajorInterval).ToString();
                        if (horizontal) e.Graphics.DrawString(text, Font, brush, at + 1, 0);
                        else e.Graphics.DrawString(text, Font, brush, 0, at + 1);
                    }
                }
            }
        }
    }
}
