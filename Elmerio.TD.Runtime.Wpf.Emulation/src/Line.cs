using System;

using Elmerio.TD.Runtime.Wpf.Emulation;
using ColorBrush = System.Windows.Media.Brush;
using Pen = System.Windows.Media.Pen;
using Brushes = System.Windows.Media.Brushes;
using DrawingPoint = System.Windows.Point;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    #region Line

    public class Line : System.Windows.Controls.Control, IControl
    {
        #region Fields

        ControlList controls;
        long beginX;
        long beginY;
        long endX;
        long endY;
        long lineThickness;
        LineStyle lineStyle;
        System.Drawing.Color backColor;
        System.Drawing.Color foreColor;

        #endregion

        #region Constructor(s)

        /// <summary>
        /// Initializes a new instance of the <see cref="Line"/> class.
        /// </summary>
        public Line()
        {
            this.controls = new ControlList(this);
            this.lineThickness = 1;
            this.lineStyle = LineStyle.Solid;
            this.Foreground = Brushes.Black;
            Focusable = false;
        }



        #endregion

        #region Overridden Methods

        /// <summary>
        /// Occurs when the line is being rendered.
        /// </summary>
        /// <param name="drawingContext">Drawing context.</param>
        protected override void OnRender(System.Windows.Media.DrawingContext drawingContext)
        {
            // Endpoints are stored in the parent canvas's coordinates, so subtracting Canvas.Left
            // and Canvas.Top turns them into coordinates local to this control. For example, begin
            // (110, 40) with Left 100 and Top 30 draws from (10, 10). Canvas.GetLeft and
            // Canvas.GetTop return NaN until a value has been set, so Left and Top must be
            // assigned before the first render for the positions to be finite.
            double xpos1 = this.beginX - System.Windows.Controls.Canvas.GetLeft(this);
            double xpos2 = this.endX - System.Windows.Controls.Canvas.GetLeft(this);
            double ypos1 = this.beginY - System.Windows.Controls.Canvas.GetTop(this);
            double ypos2 = this.endY - System.Windows.Controls.Canvas.GetTop(this);

            base.OnRender(drawingContext);

            // Any style other than the enum's default value draws one plain line in the foreground
            // brush. The default value draws the etched look below.
            if (this.LineStyle != default(LineStyle))
            {
                drawingContext.DrawLine(new Pen(Foreground, this.lineThickness), new DrawingPoint(xpos1, ypos1), new DrawingPoint(xpos2, ypos2));
            }
            else
            {
                // The etched look is two lines of equal thickness: a white line on the true path,
                // then a foreground line shifted by one thickness. With thickness 1, a horizontal
                // line at local y 10 gets white at y 10 and the foreground at y 9.
                Pen linepen = new Pen(Brushes.White, this.lineThickness);
                Pen foreLinepen = new Pen(this.Foreground, this.lineThickness);

                drawingContext.DrawLine(linepen, new DrawingPoint(xpos1, ypos1), new DrawingPoint(xpos2, ypos2));

                // For a vertical line (equal x), the shadow is shifted left by the thickness, so
                // both strokes stay visible side by side.
                if (xpos1 == xpos2)
                {
                    drawingContext.DrawLine(foreLinepen, new DrawingPoint((xpos1 - this.lineThickness), ypos1), new DrawingPoint(xpos2 - this.lineThickness, ypos2));
                }
                else if (ypos1 == ypos2)
                {
                    // For a horizontal line (equal y), the shadow is shifted up by the thickness.
                    drawingContext.DrawLine(foreLinepen, new DrawingPoint(xpos1, ypos1 - this.lineThickness), new DrawingPoint(xpos2, ypos2 - this.lineThickness));
                }
                else
                {
                    // For a sloped line, the shadow is also shifted up by the thickness.
                    drawingContext.DrawLine(foreLinepen, new DrawingPoint(xpos1, ypos1 - this.lineThickness), new DrawingPoint(xpos2, ypos2 - this.lineThickness));
                }
            }
        }

        #endregion

        #region Progress Properties

        /// <summary>
        /// Gets or sets the begin x point.
        /// </summary>
        /// <value>The begin x.</value>
        public long BeginX
        {
            get
            {
                return this.beginX;
            }
            set
            {
                // Every geometry setter calls InvalidateVisual so that OnRender runs again with
                // the new endpoints.
                this.beginX = value;
                this.InvalidateVisual();
            }
        }

        /// <summary>
        /// Gets or sets the begin y point.
        /// </summary>
        /// <value>The begin y.</value>
        public long BeginY
        {
            get
            {
                return this.beginY;
            }
            set
            {
                this.beginY = value;
                this.InvalidateVisual();
            }
        }

        /// <summary>
        /// Gets or sets the end x point.
        /// </summary>
        /// <value>The end x.</value>
        public long EndX
        {
            get
            {
                return this.endX;
            }
            set
            {
                this.endX = value;
                this.InvalidateVisual();
            }
        }

        /// <summary>
        /// Gets or sets the end y point.
        /// </summary>
        /// <value>The end y.</value>
        public long EndY
        {
            get
            {
                return this.endY;
            }
            set
            {
                this.endY = value;
                this.InvalidateVisual();
            }
        }

        /// <summary>
        /// Gets or sets the line thickness.
        /// </summary>
        /// <value>The line thickness.</value>
        public long LineThickness
        {
            get
            {
                return this.lineThickness;
            }
            set
            {
                // The thickness is a long and is used as a pen width and a pixel offset. Zero
                // gives a zero-width pen, and the etched shadow then overlaps the white line.
                this.lineThickness = value;
                this.InvalidateVisual();
            }
        }

        /// <summary>
        /// Gets or sets the line style.
        /// </summary>
        /// <value>The line style.</value>
        public LineStyle LineStyle
        {
            get
            {
                return this.lineStyle;
            }
            set
            {
                this.lineStyle = value;
                this.InvalidateVisual();
            }
        }

        #endregion

        #region not implemented Progress Properties

        /// <summary>
        /// Not implemented.
        /// </summary>
        /// <value></value>
        public string BaseTypeName { get; set; }

        /// <summary>
        /// Not implemented.
        /// </summary>
        /// <value></value>
        public bool FontUnderline { get; set; }

        /// <summary>
        /// Not implemented.
        /// </summary>
        /// <value></value>
        public string StatusText { get; set; }

        /// <summary>
        /// Not implemented.
        /// </summary>
        /// <value></value>
        public bool FontStrikethrough { get; set; }

        #endregion

        #region VBControl Interface

        /// <summary>
        /// Gets the controls.
        /// </summary>
        /// <value>The controls.</value>
        [System.ComponentModel.Browsable(false)]
        public ControlList Controls
        {
            get
            {
                return this.controls;
            }
        }

        /// <summary>
        /// Gets or sets the color of the back.
        /// </summary>
        /// <value>The color of the back.</value>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.TypeConverter(typeof(System.Drawing.ColorConverter))]
        public System.Drawing.Color BackColor
        {
            get
            {
                // An empty color means no color was assigned here, so the value from Utils is
                // returned instead of the stored field.
                if (this.backColor.IsEmpty)
                {
                    // No back color set. Returns correct standard setting.
                    return Utils.GetBackColor(this);
                }
                else
                {
                    // Back color set.
                    return this.backColor;
                }
            }
            set
            {
                // The raw value is kept so that the getter can tell whether a color was set
                // explicitly. Utils is also called so the change applies to the control.
                this.backColor = value;
                Utils.SetBackColor(this, value);
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this <see cref="Line"/> is enabled.
        /// </summary>
        /// <value><c>true</c> if enabled; otherwise, <c>false</c>.</value>
        [System.ComponentModel.Browsable(false)]
        public bool Enabled
        {
            get
            {
                return Utils.GetEnabled(this);
            }
            set
            {
                Utils.SetEnabled(this, value);
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this <see cref="Line"/> is focused.
        /// </summary>
        /// <value><c>true</c> if focused; otherwise, <c>false</c>.</value>
        [System.ComponentModel.Browsable(false)]
        public bool Focused { get; set; }

        /// <summary>
        /// Gets or sets the font.
        /// </summary>
        /// <value>The font.</value>
        [System.ComponentModel.Browsable(false)]
        public System.Drawing.Font Font
        {
            get
            {
                return Utils.GetFont(this);
            }
            set
            {
                Utils.SetFont(this, value);
            }
        }

        /// <summary>
        /// Gets or sets the color of the fore.
        /// </summary>
        /// <value>The color of the fore.</value>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.TypeConverter(typeof(System.Drawing.ColorConverter))]
        public System.Drawing.Color ForeColor
        {
            get
            {
                // As with BackColor, an empty stored color falls back to the value from Utils.
                if (this.foreColor.IsEmpty)
                {
                    // No fore color set. Returns correct standard setting.
                    return Utils.GetForeColor(this);
                }
                else
                {
                    // Fore color set.
                    return this.foreColor;
                }
            }
            set
            {
                this.foreColor = value;
                Utils.SetForeColor(this, value);
            }
        }

        /// <summary>
        /// Gets or sets the name of the internal.
        /// </summary>
        /// <value>The name of the internal.</value>
        public string InternalName { get; set; }

        /// <summary>
        /// Not implemented.
        /// Gets the handle.
        /// </summary>
        /// <value>The handle.</value>
        [System.ComponentModel.Browsable(false)]
        public System.IntPtr Handle
        {
            get
            {
                // There is no native window behind this control, so the handle is always
                // IntPtr.Zero.
                return IntPtr.Zero;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is disposed.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if this instance is disposed; otherwise, <c>false</c>.
        /// </value>
        [System.ComponentModel.Browsable(false)]
        public bool IsDisposed { get; set; }

        /// <summary>
        /// Gets or sets the parent control.
        /// </summary>
        /// <value>The parent control.</value>
        [System.ComponentModel.Browsable(false)]
        public IControl ParentControl
        {
            get
            {
                return Utils.GetParentControl(this);
            }
            set
            {
                Utils.SetParentControl(this, value);
            }
        }

        /// <summary>
        /// Gets the parent form.
        /// </summary>
        /// <value>The parent form.</value>
        [System.ComponentModel.Browsable(false)]
        public Form ParentForm
        {
            get
            {
                return this.FindForm();
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this <see cref="Line"/> has the tab stop.
        /// </summary>
        /// <value><c>true</c> if tab stop; otherwise, <c>false</c>.</value>
        [System.ComponentModel.Browsable(false)]
        public bool TabStop
        {
            get
            {
                return Utils.GetTabStop(this);
            }
            set
            {
                Utils.SetTabStop(this, value);
            }
        }

        /// <summary>
        /// Gets or sets the index of the tab.
        /// </summary>
        /// <value>The index of the tab.</value>
        public int TabIndex { get; set; }

        /// <summary>
        /// Gets or sets the text.
        /// </summary>
        /// <value>The text.</value>
        [System.ComponentModel.Browsable(false)]
        public virtual string Text
        {
            get
            {
                return Utils.GetText(this);
            }
            set
            {
                Utils.SetText(this, value);
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this <see cref="Line"/> is visible.
        /// </summary>
        /// <value><c>true</c> if visible; otherwise, <c>false</c>.</value>
        [System.ComponentModel.Browsable(false)]
        public bool Visible
        {
            get
            {
                return Utils.GetVisible(this);
            }
            set
            {
                Utils.SetVisible(this, value);
            }
        }
        #endregion

        #region IControl Interface Extensions
        // This methods are used to finish the implementation of VBControl.

        /// <summary>
        /// Gets or sets the Left x coordinate.
        /// </summary>
        /// <value>The left x coordinate.</value>
        [System.ComponentModel.Browsable(false)]
        public double Left
        {
            get
            {
                return System.Windows.Controls.Canvas.GetLeft(this);
            }
            set
            {
                // Moving to a new Left keeps the horizontal length and direction. Whichever
                // endpoint is leftmost takes the new value. For example, beginX 50 and endX 20
                // give a length of 30, and setting Left to 100 makes endX 100 and beginX 130.
                long xLength = System.Math.Abs(this.endX - this.beginX);
                // The cast truncates toward zero, so fractional positions lose their fraction in
                // the endpoints while Canvas.Left keeps the exact double.
                long newValue = (long)value;

                // Equal x values take this branch, so a vertical line moves both endpoints to the
                // new Left.
                if (this.endX >= this.beginX)
                {
                    this.beginX = newValue;
                    this.endX = newValue + xLength;
                }
                else
                {
                    this.endX = newValue;
                    this.beginX = newValue + xLength;
                }
                // Canvas.Left must change together with the endpoints. OnRender subtracts it, so
                // updating one without the other shifts the drawn line inside the control.
                System.Windows.Controls.Canvas.SetLeft(this, value);

                this.InvalidateVisual();
            }
        }

        /// <summary>
        /// Gets or sets the Top y coordinate.
        /// </summary>
        /// <value>The top y coordinate.</value>
        [System.ComponentModel.Browsable(false)]
        public double Top
        {
            get
            {
                return System.Windows.Controls.Canvas.GetTop(this);
            }
            set
            {
                // This is the vertical counterpart of Left: the topmost endpoint takes the new
                // value, and the height and direction are kept.
                long yLength = System.Math.Abs(this.endY - this.beginY);
                long newValue = (long)value;

                if (this.endY >= this.beginY)
                {
                    this.beginY = newValue;
                    this.endY = newValue + yLength;
                }
                else
                {
                    this.endY = newValue;
                    this.beginY = newValue + yLength;
                }
                // This keeps Canvas.Top in step with the endpoints for the subtraction in
                // OnRender.
                System.Windows.Controls.Canvas.SetTop(this, value);

                this.InvalidateVisual();
            }
        }

        /// <summary>
        /// Gets or sets the Right x coordinate.
        /// </summary>
        /// <value>The right x coordinate.</value>
        [System.ComponentModel.Browsable(false)]
        public double Right
        {
            get
            {
                // Right is derived from the endpoints, not from the canvas, and is the larger x.
                return System.Math.Max(this.beginX, this.endX);
            }
            set
            {
                // Only the rightmost endpoint moves, so setting Right changes the length and
                // leaves Left and Canvas.Left as they are. For example, begin 10 and end 40 with
                // Right set to 60 gives end 60 and a length of 50.
                if (this.endX >= this.beginX)
                {
                    this.endX = (long)value;
                }
                else
                {
                    this.beginX = (long)value;
                }

                this.InvalidateVisual();
            }
        }

        /// <summary>
        /// Gets or sets the Bottom y coordinate.
        /// </summary>
        /// <value>The bottom y coordinate.</value>
        [System.ComponentModel.Browsable(false)]
        public double Bottom
        {
            get
            {
                return System.Math.Max(this.beginY, this.endY);
            }
            set
            {
                // Only the lower endpoint moves, which changes the height and leaves Top
                // unchanged.
                if (this.endY >= this.beginY)
                {
                    this.endY = (long)value;
                }
                else
                {
                    this.beginY = (long)value;
                }

                this.InvalidateVisual();
            }
        }

        /// <summary>
        /// Gets or sets the size.
        /// </summary>
        /// <value>The size.</value>
        [System.ComponentModel.Browsable(false)]
        public System.Windows.Size Size
        {
            get
            {
                // Size is the absolute extent of the endpoints, so a line drawn right to left
                // still reports a positive width.
                System.Windows.Size length = new System.Windows.Size();

                length.Width = System.Math.Abs(this.endX - this.beginX);
                length.Height = System.Math.Abs(this.endY - this.beginY);

                return length;
            }
            set
            {
                // The setter keeps the smaller coordinate fixed and moves the other one, which
                // preserves the line's direction. For example, begin 10 and end 40 with Width set
                // to 5 gives end 15. A negative width puts the moving endpoint on the other side
                // of the fixed one.
                if (this.endX >= this.beginX)
                {
                    endX = this.beginX + (long)value.Width;
                }
                else
                {
                    beginX = this.endX + (long)value.Width;
                }

                if (this.endY >= this.beginY)
                {
                    this.endY = this.beginY + (long)value.Height;
                }
                else
                {
                    this.beginY = this.endY + (long)value.Height;
                }

                this.InvalidateVisual();
            }
        }

        /// <summary>
        /// Brings to front.
        /// </summary>
        public void BringToFront()
        {
            Utils.BringToFront(this);
        }

        /// <summary>
        /// Does the drag drop.
        /// </summary>
        /// <param name="value">The object.</param>
        /// <param name="effects">The effect.</param>
        public void DoDragDrop(object value, System.Windows.DragDropEffects effects)
        {
            System.Windows.DragDrop.DoDragDrop(this, value, effects);
        }

        /// <summary>
        /// Marks this instance as disposed.
        /// </summary>
        public void Dispose()
        {
            // This only sets the flag. No resources are released, and the control stays in the
            // visual tree.
            this.IsDisposed = true;
        }

        /// <summary>
        /// Finds the form.
        /// </summary>
        /// <returns></returns>
        public Form FindForm()
        {
            return Form.FindForm(this);
        }

        /// <summary>
        /// Hides this instance.
        /// </summary>
        public void Hide()
        {
            // Hide and Show go through Visible, so they follow the same path as setting Visible
            // through Utils.
            this.Visible = false;
        }

        /// <summary>
        /// Invalidates this instance.
        /// </summary>
        public void Invalidate()
        {
            // Not supported.
        }

        /// <summary>
        /// Selects this instance.
        /// </summary>
        public void Select()
        {
            Utils.Select(this);
        }

        /// <summary>
        /// Sets the style.
        /// </summary>
        /// <param name="flag">The flag.</param>
        /// <param name="value">if set to <c>true</c> [value].</param>
        protected void SetStyle(ControlStyles flag, bool value)
        {
            // Not supported in terminal.
        }

        /// <summary>
        /// Not implemented.
        /// </summary>
        public void Refresh()
        {
        }

        /// <summary>
        /// Shows this instance.
        /// </summary>
        public void Show()
        {
            this.Visible = true;
        }

        /// <summary>
        /// Not implemented.
        /// </summary>
        public void Update()
        {
        }
        #endregion

        #region Mouse Events

        /// <summary>
        /// Called when [click].
        /// </summary>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        public virtual void OnClick(EventArgs e)
        { }

        #endregion

        #region Drag'N Drop Events
        
        /// <summary>
        /// NOTE: this item does not support Drag'nDrop, ctrl.Events only as a "target"
        /// Called when [drag drop].
        /// </summary>
        /// <param name="arg">The <see cref="T:System.Windows.DragEventArgs"/> instance containing the event data.</param>
        public virtual void OnDragDrop(DragEventArgs arg)
        {
        }
        
        /// <summary>
        /// NOTE: this item does not support Drag'nDrop, ctrl.Events only as a "target"
        /// Called when [drag enter].
        /// </summary>
        /// <param name="arg">The <see cref="T:System.Windows.DragEventArgs"/> instance containing the event data.</param>
        public virtual void OnDragEnter(DragEventArgs arg)
        {
        }

        /// <summary>
        /// NOTE: this item does not support Drag'nDrop, ctrl.Events only as a "target"
        /// Called when [drag leave].
        /// </summary>
        /// <param name="arg">The <see cref="T:System.Windows.DragEventArgs"/> instance containing the event data.</param>
        public virtual void OnDragLeave(DragEventArgs arg)
        {
        }

        /// <summary>
        /// NOTE: this item does not support Drag'nDrop, ctrl.Events only as a "target"
        /// Called when [drag start].
        /// </summary>
        /// <param name="arg">The <see cref="T:System.Windows.DragEventArgs"/> instance containing the event data.</param>
        public virtual void OnDragStart(DragEventArgs arg)
        {
        }

        /// <summary>
        /// NOTE: this item does not support Drag'nDrop, ctrl.Events only as a "target"
        /// Called when [drag over].
        /// </summary>
        /// <param name="arg">The <see cref="T:System.Windows.DragEventArgs"/> instance containing the event data.</param>
        public virtual void OnDragOver(DragEventArgs arg)
        {
        }

        #endregion

        #region Focus Events
        /// <summary>
        /// Called when [got focus].
        /// Note: If a Windows Form calls OnGotFocus in an overridden method, 
        /// the base class's OnGotFocus method should be called so that 
        /// registered delegates receive the event.
        /// </summary>
        /// <param name="arg">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        public virtual void OnGotFocus(EventArgs arg)
        {
        }

        /// <summary>
        /// Called when [enter].
        /// </summary>
        /// <param name="arg">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        public virtual void OnEnter(EventArgs arg)
        {
        }

        /// <summary>
        /// Called when [give feedback].
        /// </summary>
        /// <param name="gfbevent">The <see cref="GiveFeedbackEventArgs"/> instance containing the event data.</param>
        public virtual void OnGiveFeedback(GiveFeedbackEventArgs gfbevent)
        {
        }

        /// <summary>
        /// Called when [leave].
        /// </summary>
        /// <param name="arg">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        public virtual void OnLeave(EventArgs arg)
        {
        }

        /// <summary>
        /// Called when [lost focus].
        /// </summary>
        /// <param name="arg">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        public virtual void OnLostFocus(EventArgs arg)
        { }
        #endregion

        #region Keyboard Events

        /// <summary>
        /// Called when [key down].
        /// </summary>
        /// <param name="args">The <see cref="Elmerio.TD.Runtime.Wpf.Emulation.KeyEventArgs"/> instance containing the event data.</param>
        public virtual void OnKeyDown(KeyEventArgs args)
        {
        }

        /// <summary>
        /// Called when [key press].
        /// </summary>
        /// <param name="args">The <see cref="Elmerio.TD.Runtime.Wpf.Emulation.KeyEventArgs"/> instance containing the event data.</param>
        public virtual void OnKeyPress(KeyEventArgs args)
        {
        }

        /// <summary>
        /// Called when [key up].
        /// </summary>
        /// <param name="args">The <see cref="Elmerio.TD.Runtime.Wpf.Emulation.KeyEventArgs"/> instance containing the event data.</param>
        public virtual void OnKeyUp(KeyEventArgs args)
        {
        }
        #endregion

        #region Mouse Events

        /// <summary>
        /// Called when [mouse down].
        /// </summary>
        /// <param name="arg">The <see cref="Elmerio.TD.Runtime.Wpf.Emulation.MouseEventArgs"/> instance containing the event data.</param>
        public virtual void OnMouseDown(MouseEventArgs arg)
        {
        }

        /// <summary>
        /// Called when [mouse enter].
        /// </summary>
        /// <param name="arg">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        public virtual void OnMouseEnter(EventArgs arg)
        {
        }

        /// <summary>
        /// Called when [mouse move].
        /// </summary>
        /// <param name="arg">The <see cref="Elmerio.TD.Runtime.Wpf.Emulation.MouseEventArgs"/> instance containing the event data.</param>
        public virtual void OnMouseMove(MouseEventArgs arg)
        {
        }

        /// <summary>
        /// Called when [mouse up].
        /// </summary>
        /// <param name="arg">The <see cref="Elmerio.TD.Runtime.Wpf.Emulation.MouseEventArgs"/> instance containing the event data.</param>
        public virtual void OnMouseUp(MouseEventArgs arg)
        {
        }
        #endregion

        #region Other Events
        /// <summary>
        /// Ons the double click.
        /// </summary>
        /// <param name="arg">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        public virtual void OnDoubleClick(EventArgs arg)
        {
        }

        /// <summary>
        /// Called when [query continue drag].
        /// </summary>
        /// <param name="args">The <see cref="QueryContinueDragEventArgs"/> instance containing the event data.</param>
        public virtual void OnQueryContinueDrag(QueryContinueDragEventArgs args)
        {
        }

        /// <summary>
        /// Called when [validating].
        /// </summary>
        /// <param name="args">The <see cref="System.ComponentModel.CancelEventArgs"/> instance containing the event data.</param>
        public virtual void OnValidating(System.ComponentModel.CancelEventArgs args)
        {
        }
        #endregion

        #region IControl Members

        /// <summary>
        /// This explicit interface member forwards to the WPF ToolTip property, so both names read
        /// and write the same value.
        /// </summary>
        object IControl.ToolTip
        {
            get
            {
                return ToolTip;
            }
            set
            {
                ToolTip = value;
            }
        }

        #endregion

    }
    #endregion
}
