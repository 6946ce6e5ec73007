/*
 * Wraps a DispatcherTimer in a non-visual Canvas so it can sit among the emulated controls and
 * answer the shared IControl interface. All timing state lives in the private DispatcherTimer:
 * Interval, IsEnabledInternal, Start and Stop forward straight to it, and TimerTick relays its
 * tick as this control's Tick event. Most other IControl members hand off to Utils helpers or keep
 * plain auto-property values, and the many On... methods are empty virtual hooks. Dispose stops
 * the timer and unhooks the relay, so Tick is not raised afterwards even if Start is called again.
 */
using System;
using System.Drawing;
using System.Threading;
using System.Windows;
using System.Windows.Controls;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    /// <summary>
    /// Non-visual control that raises Tick from a DispatcherTimer on the UI thread of the thread
    /// that created it. Tick handlers can therefore touch UI without marshalling, but a long
    /// handler blocks the UI.
    /// </summary>
    public class Timer : Canvas, IControl
    {
        public event EventHandler Tick;
        static Timer()
        {
            // Uses Canvas's default style, because Timer defines no style of its own.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(Timer),
                new FrameworkPropertyMetadata(typeof(Canvas)));
        }

        /// <summary>
        /// Created by the field initializer, so it exists before the constructor body runs. Its
        /// Interval stays at the DispatcherTimer default of zero until Interval is set.
        /// </summary>
        private System.Windows.Threading.DispatcherTimer timer = new System.Windows.Threading.DispatcherTimer();

        public Timer()
            : base()
        {
            // Only the constructor assigns this list, and Controls exposes it with no setter.
            this.controls = new ControlList(this);
            // Subscribed once in the constructor, so Start and Stop never add handlers twice.
            this.timer.Tick += new EventHandler(TimerTick);        
        }

        /// <summary>
        /// Whole milliseconds only. Reading it truncates any fraction, and a negative value throws
        /// from DispatcherTimer.
        /// </summary>
        public int Interval
        {
            get { return (int)this.timer.Interval.TotalMilliseconds; }
            set { this.timer.Interval = TimeSpan.FromMilliseconds(value); }
        }

        /// <summary>
        /// Setting this to true is the same as Start, and false is the same as Stop. The timer
        /// begins stopped.
        /// </summary>
        public bool IsEnabledInternal
        {
            // Reading this reports whether the DispatcherTimer is running right now, so it also
            // reflects earlier calls to Start and Stop.
            get { return this.timer.IsEnabled; }
            set { this.timer.IsEnabled = value; }
        }

        /// <summary>
        /// Raises Tick with this control as the sender, not the DispatcherTimer.
        /// </summary>
        private void TimerTick(object sender, EventArgs arg)
        {
            // With no subscribers the timer keeps running, but each tick is dropped here.
            if (Tick != null)
                Tick(this, arg);
        }

        public void Start()
        {
            this.timer.Start();
        }

        public void Stop()
        {
            this.timer.Stop();
        }

        /// <summary>
        /// Nothing in this class reads these four values. They are only stored for callers.
        /// </summary>
        public string BaseTypeName { get; set; }
        public string StatusText { get; set; }

        public bool FontUnderline { get; set; }
        public bool FontStrikethrough { get; set; }
        
        #region IControl implementation

        private ControlList controls;
        /// <summary>
        /// Both fields start as the default Color, which IsEmpty reports as empty, and the getters
        /// treat that as not set.
        /// </summary>
        private Color backColor, foreColor;

        [System.ComponentModel.Browsable(false)]
        public double Bottom
        {
            get { return Utils.GetBottom(this); }
            set { Utils.SetBottom(this, value); }
        }

        [System.ComponentModel.Browsable(false)]
        public ControlList Controls
        {
            get { return this.controls; }
        }

        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.TypeConverter(typeof(System.Drawing.ColorConverter))]
        public Color BackColor
        {
            // A colour set through this property is returned as it was set. When none is set, the
            // colour is read back from the visual.
            get
            {
                if (!this.backColor.IsEmpty)
                    return this.backColor;

                return Utils.GetBackColor(this);                
            }
            set
            {
                // Storing Color.Empty clears the cached colour, so later reads fall back to the
                // visual again.
                this.backColor = value;
                Utils.SetBackColor(this, value);
            }
        }

        [System.ComponentModel.Browsable(false)]
        public bool Enabled
        {
            get
            {
                // This goes through Utils and is separate from IsEnabledInternal. Only
                // IsEnabledInternal, Start, Stop and Dispose change whether the timer runs.
                return Utils.GetEnabled(this);
            }
            set
            {
                Utils.SetEnabled(this, value);
            }
        }
        
        /// <summary>
        /// Plain stored state. Select and the focus hooks in this class neither read nor set it.
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        public bool Focused { get; set; }
        
        [System.ComponentModel.Browsable(false)]
        public Font Font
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

        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.TypeConverter(typeof(System.Drawing.ColorConverter))]
        public Color ForeColor
        {
            get
            {
                // Uses the same fallback rule as BackColor. For example, after ForeColor is set to
                // Color.Red, reads return Red no matter what the visual shows.
                if (!this.foreColor.IsEmpty)
                    return this.foreColor;

                return Utils.GetForeColor(this);
            }
            set
            {
                this.foreColor = value;
                Utils.SetForeColor(this, value);
            }
        }

        public string InternalName { get; set; }

        [System.ComponentModel.Browsable(false)]
        public IntPtr Handle
        {
            // There is no native window behind a WPF element, so this is always a zero handle.
            get { return new IntPtr(0); }
        }
        
        /// <summary>
        /// Within this class, only Dispose sets this, but the public setter lets callers change it
        /// too.
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        public bool IsDisposed { get; set; }
        
        [System.ComponentModel.Browsable(false)]
        public double Left
        {
            get { return Utils.GetLeft(this); }
            set { Utils.SetLeft(this, value); }
        }
        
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
        
        [System.ComponentModel.Browsable(false)]
        public Form ParentForm
        {
            get
            {
                // Defers to FindForm, so both members give the same result.
                return this.FindForm();
            }
        }
        
        [System.ComponentModel.Browsable(false)]
        public double Right
        {
            get { return Utils.GetRight(this); }
            set { Utils.SetRight(this, value); }
        }
        
        [System.ComponentModel.Browsable(false)]
        public System.Windows.Size Size
        {
            get
            {
                return Utils.GetSize(this);
            }
            set
            {
                Utils.SetSize(this, value);
            }
        }
        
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
        
        [System.ComponentModel.Browsable(false)]
        public double Top
        {
            get { return Utils.GetTop(this); }
            set { Utils.SetTop(this, value); }
        }

        [System.ComponentModel.Browsable(false)]
        public bool Visible
        {
            get { return Utils.GetVisible(this); }
            set { Utils.SetVisible(this, value); }
        }

        public int TabIndex { get; set; } 

        public void BringToFront()
        {
            Utils.BringToFront(this);
        }

        public void DoDragDrop(object value, System.Windows.DragDropEffects effects)
        {
            // DragDrop.DoDragDrop blocks until the drag ends and returns the final effect, which
            // is discarded here.
            System.Windows.DragDrop.DoDragDrop(this, value, effects);            
        }

        /// <summary> 
        /// Disposes the control.
        /// </summary>
        public void Dispose()
        {
            // Stops the timer and detaches its handler, then sets the flag.
            this.timer.Stop();
            // Removing through a new delegate works because delegate removal matches by target and
            // method, so this undoes the subscription made in the constructor.
            this.timer.Tick -= new EventHandler(TimerTick);
            this.IsDisposed = true;
        }

        /// <summary> 
        /// Searches up the parent-chain to find the form for this control.
        /// </summary>
        public Form FindForm()
        {
            return Form.FindForm(this);
        }

        public void Hide()
        {
            // Hide and Show both go through Visible, so they use the same Utils path as setting it
            // directly.
            this.Visible = false;
        }

        /// <summary>
        /// Invalidate, Refresh and Update have empty bodies, so calling them has no effect on this
        /// control.
        /// </summary>
        public void Invalidate()
        {
        }

        /// <summary> 
        /// Selects the given control.
        /// </summary>
        public void Select()
        {
            Utils.Select(this);
        }

        /// <summary>
        /// Both arguments are ignored.
        /// </summary>
        protected void SetStyle(ControlStyles flag, bool value)
        {
        }

        public void Refresh()
        {
        }

        public void Show()
        {
            this.Visible = true;
        }

        public void Update()
        {
        }

        /// <summary>
        /// The explicit implementation maps IControl.ToolTip onto the FrameworkElement ToolTip
        /// property that the control inherits.
        /// </summary>
        object IControl.ToolTip
        {
            get
            {
                return this.ToolTip;
            }
            set
            {
                this.ToolTip = value;
            }
        }

        /// <summary>
        /// These On... hooks are empty virtual methods. Nothing in this class calls them, so they
        /// run only when a caller or subclass invokes them.
        /// </summary>
        public virtual void OnClick(EventArgs e)
        {
        }

        public virtual void OnDragDrop(DragEventArgs arg)
        {
        }

        public virtual void OnDragEnter(DragEventArgs arg)
        {
        }

        public virtual void OnDragLeave(DragEventArgs arg)
        {
        }

        public virtual void OnDragStart(DragEventArgs arg)
        {
        }

        public virtual void OnDragOver(DragEventArgs arg)
        {
        }

        public virtual void OnGotFocus(EventArgs arg)
        {
        }

        public virtual void OnEnter(EventArgs arg)
        {
        }

        public virtual void OnGiveFeedback(GiveFeedbackEventArgs gfbevent)
        {
        }

        public virtual void OnLeave(EventArgs arg)
        {
        }

        public virtual void OnLostFocus(EventArgs arg)
        {
        }

        public virtual void OnKeyDown(KeyEventArgs args)
        {
        }

        public virtual void OnKeyPress(KeyEventArgs args)
        {
        }

        public virtual void OnKeyUp(KeyEventArgs args)
        {
        }

        public virtual void OnMouseDown(MouseEventArgs arg)
        {
        }

        public virtual void OnMouseEnter(EventArgs args)
        {
        }

        public virtual void OnMouseMove(MouseEventArgs arg)
        {
        }

        public virtual void OnMouseUp(MouseEventArgs arg)
        {
        }

        public virtual void OnDoubleClick(EventArgs arg)
        {
        }

        public virtual void OnQueryContinueDrag(QueryContinueDragEventArgs args)
        {
        }

        public virtual void OnValidating(System.ComponentModel.CancelEventArgs args)
        {
        }

        #endregion
    }
}
