/*
 * Emulates a form-style progress bar as a Grid that stacks a WPF ProgressBar with a centred
 * TextBlock showing the value followed by "%". Range and step settings forward to the inner bar,
 * while Font and ForeColor style only the text. Writing Value updates the bar and the text, then
 * flushes pending events so the display refreshes even inside a busy loop. The IControl members
 * mostly delegate to Utils helpers. Many of the layout, painting and event hooks are empty, so
 * calling them has no visible effect.
 */
using System;
using System.ComponentModel;
using System.Windows;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
  /// <summary>
  /// Progress bar with a centred percentage text on top of it.
  /// </summary>
  public class ProgressBar : System.Windows.Controls.Grid, IControl, IInputElement
  {
    /// <summary>
    /// Inner WPF bar that holds Value, Minimum, Maximum, SmallChange, Orientation, border thickness
    /// and TabIndex.
    /// </summary>
    private System.Windows.Controls.ProgressBar progressBar;
    /// <summary>
    /// Overlay that shows the percentage text, and the only element that Font and ForeColor affect.
    /// </summary>
    private System.Windows.Controls.TextBlock text;
    private ControlList controls;
    /// <summary>
    /// Empty until BackColor is set, and the getter treats empty as "not set".
    /// </summary>
    private System.Drawing.Color backColor;
    private System.Drawing.Color textColor;
    private bool mUsingCustomBrush;

    static ProgressBar()
    {
    }

    public ProgressBar()
    {
      progressBar = new System.Windows.Controls.ProgressBar
      {
        HorizontalAlignment = HorizontalAlignment.Stretch,
        VerticalAlignment = VerticalAlignment.Stretch
      };
      // The text starts blank in blue on a transparent background, so the bar shows through around
      // it.
      text = new System.Windows.Controls.TextBlock
      {
        Text = "",
        Foreground = System.Windows.Media.Brushes.Blue,
        Background = System.Windows.Media.Brushes.Transparent,
        HorizontalAlignment = HorizontalAlignment.Center,
        VerticalAlignment = VerticalAlignment.Center
      };
      // Order matters here. Both children share the default grid cell, and the text is added
      // second so it draws on top of the bar.
      this.Children.Add(progressBar);
      this.Children.Add(text);
      controls = new ControlList(this);
      Application.InitializeStyle(this);
    }

    #region Progress

    /// <summary>
    /// Step and SmallChange both read and write progressBar.SmallChange, so setting either one
    /// changes the other.
    /// </summary>
    public double Step
    {
      get { return progressBar.SmallChange; }
      set { progressBar.SmallChange = value; }
    }

    /// <summary>
    /// Goes through the Value setter, so the text and the event flush update too.
    /// </summary>
    public void Increment(int amount)
    {
      Value += amount;
    }

    public void PerformStep()
    {
      // The current Value is read back from the inner bar, so a step starts from the clamped value
      // rather than from whatever was last assigned.
      Value += Step;
    }

    public void SuspendLayout()
    {
    }

    public void ResumeLayout(bool flag)
    {
    }

    protected virtual void Dispose(bool flag)
    {
    }

    public double Value
    {
      get { return progressBar.Value; }
      set
      {
        // WPF coerces the inner bar's Value into the Minimum to Maximum range.
        progressBar.Value = value;
        // The text uses the assigned value truncated to an integer, not a ratio to Maximum. For
        // example, 42.9 shows "42%", and 150 with Maximum 100 shows "150%" while the bar sits at
        // 100.
        text.Text = ((int)value).ToString() + "%";
        // Pumps queued UI events so the new value appears before control returns to a long-running
        // caller.
        Utils.FlushEvents();
      }
    }

    public double Minimum
    {
      get { return progressBar.Minimum; }
      set { progressBar.Minimum = value; }
    }

    public double Maximum
    {
      get { return progressBar.Maximum; }
      set { progressBar.Maximum = value; }
    }

    public double SmallChange
    {
      get { return progressBar.SmallChange; }
      set { progressBar.SmallChange = value; }
    }

    public System.Windows.Controls.Orientation Orientation
    {
      get { return progressBar.Orientation; }
      set { progressBar.Orientation = value; }
    }

    public Thickness BorderThickness
    {
      get { return progressBar.BorderThickness; }
      set { progressBar.BorderThickness = value; }
    }

    #endregion

    #region IControl Members

    public string BaseTypeName
    {
      get; set;
    }

    public string StatusText
    {
      get; set;
    }

    public bool FontUnderline
    {
      get; set;
    }

    public bool FontStrikethrough
    {
      get; set;
    }

    [Browsable(false)]
    public double Bottom
    {
      get { return Utils.GetBottom(this); }
      set { Utils.SetBottom(this, value); }
    }

    [Browsable(false)]
    public ControlList Controls
    {
      get { return controls; }
    }

    [TypeConverter(typeof(System.Drawing.ColorConverter))]
    [Browsable(false)]
    public System.Drawing.Color BackColor
    {
      get
      {
        // Returns the last colour set. If none has been set, it falls back to the colour that
        // Utils reads from the inner bar.
        if (!backColor.IsEmpty)
          return backColor;
        return Utils.GetForeColor(progressBar);
      }
      set
      {
        backColor = value;
        // Paints the Grid's background, which sits behind both children, with the ARGB channels
        // copied one to one.
        this.Background = new System.Windows.Media.SolidColorBrush(
          System.Windows.Media.Color.FromArgb(value.A, value.R, value.G, value.B));
      }
    }

    [Browsable(false)]
    public bool Enabled
    {
      get { return Utils.GetEnabled(this); }
      set { Utils.SetEnabled(this, value); }
    }

    [Browsable(false)]
    public bool Focused
    {
      get; set;
    }

    [Browsable(false)]
    public System.Drawing.Font Font
    {
      get { return Utils.GetFont(text); }
      // Font changes only the percentage text, not the bar.
      set { Utils.SetFont(text, value); }
    }

    [TypeConverter(typeof(System.Drawing.ColorConverter))]
    [Browsable(false)]
    public System.Drawing.Color ForeColor
    {
      get
      {
        if (!textColor.IsEmpty)
          return textColor;
        return Utils.GetForeColor(text);
      }
      set
      {
        textColor = value;
        // The colour is kept in textColor so the getter returns exactly what was assigned, and is
        // also applied to the text.
        Utils.SetForeColor(text, value);
      }
    }

    public string InternalName
    {
      get; set;
    }

    [Browsable(false)]
    public IntPtr Handle
    {
      // This control has no native window, so the handle is always zero.
      get { return IntPtr.Zero; }
    }

    [Browsable(false)]
    public bool IsDisposed
    {
      get; set;
    }

    [Browsable(false)]
    public double Left
    {
      get { return Utils.GetLeft(this); }
      set { Utils.SetLeft(this, value); }
    }

    [Browsable(false)]
    public IControl ParentControl
    {
      get { return Utils.GetParentControl(this); }
      set { Utils.SetParentControl(this, value); }
    }

    [Browsable(false)]
    public Form ParentForm
    {
      get { return FindForm(); }
    }

    [Browsable(false)]
    public double Right
    {
      get { return Utils.GetRight(this); }
      set { Utils.SetRight(this, value); }
    }

    [Browsable(false)]
    public Size Size
    {
      get { return Utils.GetSize(this); }
      set { Utils.SetSize(this, value); }
    }

    [Browsable(false)]
    public bool TabStop
    {
      get { return Utils.GetTabStop(this); }
      set { Utils.SetTabStop(this, value); }
    }

    [Browsable(false)]
    public virtual string Text
    {
      get { return Utils.GetText(this); }
      set { Utils.SetText(this, value); }
    }

    [Browsable(false)]
    public double Top
    {
      get { return Utils.GetTop(this); }
      set { Utils.SetTop(this, value); }
    }

    [Browsable(false)]
    public bool Visible
    {
      get { return Utils.GetVisible(this); }
      set { Utils.SetVisible(this, value); }
    }

    public void BringToFront()
    {
      Utils.BringToFront(this);
    }

    public void DoDragDrop(object value, DragDropEffects effects)
    {
      DragDrop.DoDragDrop(this, value, effects);
    }

    public void Dispose()
    {
      // Only marks the control as disposed. No children or resources are released.
      IsDisposed = true;
    }

    public Form FindForm()
    {
      return Form.FindForm(this);
    }

    public void Hide()
    {
      Visible = false;
    }

    public void Invalidate()
    {
    }

    public void Select()
    {
      Utils.Select(this);
    }

    protected void SetStyle(ControlStyles flag, bool value)
    {
    }

    public void Refresh()
    {
    }

    public void Show()
    {
      Visible = true;
    }

    public void Update()
    {
    }

    public int TabIndex
    {
      // The tab index is kept on the inner bar, not on the Grid.
      get { return progressBar.TabIndex; }
      set { progressBar.TabIndex = value; }
    }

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

    public virtual void OnMouseEnter(EventArgs arg)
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

    public virtual void OnValidating(CancelEventArgs args)
    {
    }

    object IControl.ToolTip
    {
      get { return this.ToolTip; }
      set { this.ToolTip = value; }
    }

    #endregion
  }
}
