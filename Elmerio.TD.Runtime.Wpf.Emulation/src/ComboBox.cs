/*
 * Wraps the WPF ComboBox so it offers a WinForms-style surface through ITextControl:
 * System.Drawing colors and fonts, Left/Top/Bottom positioning, DropDownStyle, Sorted, MaxLength
 * and a delimited ListValue item list. Most position, color, text and visibility members pass
 * straight to Utils helpers. AddItem wraps plain values in SortableComboBoxItem, which is what
 * lets Sorted order the list. Text-box features reach the template part PART_EditableTextBox
 * through FindTextBox; before a template exists they do nothing or return 0, and OnApplyTemplate
 * applies a stored MaxLength later. The Simple style switches to the SimpleComboBox resource
 * style, and OnRenderSizeChanged then lays out its text box and list by hand.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    public class ComboBox: System.Windows.Controls.ComboBox, ITextControl 
    {
        /// <summary>
        /// Height of the testbox when style is set to Simple.
        /// </summary>
        const double TEXTBOX_HEIGHT = 18;
        
        #region Events
        
        /// <summary>
        /// Click, TextChanged and KeyDown are plain CLR events that only the Raise methods below
        /// fire; KeyDown hides the inherited routed KeyDown event of the same name.
        /// </summary>
        public event System.EventHandler Click;
        public event System.EventHandler TextChanged;
        public event System.EventHandler KeyDown;
        /// <summary>
        /// Hides the routed WPF PreviewKeyDown with a CLR event carrying the emulation's
        /// KeyEventArgs; OnPreviewKeyDown raises it after the base handling.
        /// </summary>
        public new event EventHandler<KeyEventArgs> PreviewKeyDown;
        
        #endregion
        
        /// <summary>
        /// Points the default style key at the base WPF ComboBox, so this subclass uses the
        /// standard ComboBox theme style without a style keyed to its own type.
        /// </summary>
        static ComboBox()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(ComboBox), new FrameworkPropertyMetadata(typeof(System.Windows.Controls.ComboBox)));
        }
        
      
        /// <summary>
        /// Holds the last string given to ListValue; FontUnderline and FontStrikethrough assign it
        /// again to rebuild the items.
        /// </summary>
        private string listValue = string.Empty;
        private ControlList controls;
        /// <summary>
        /// Color.Empty means no color was set here, and BackColor then reads the color back through
        /// Utils instead; foreColor works the same way.
        /// </summary>
        private System.Drawing.Color backColor = System.Drawing.Color.Empty;
        private System.Drawing.Color foreColor = System.Drawing.Color.Empty;
        
        /// <summary>
        /// The default DropDown style matches the IsEditable = true that the constructor sets.
        /// </summary>
        private ComboBoxStyle dropdownStyle = ComboBoxStyle.DropDown;
        /// <summary>
        /// Set only in Simple style, by OnApplyTemplate; while it is null, OnSelectionChanged skips
        /// the text copy and no Return handler is attached.
        /// </summary>
        private TextBox textbox;
        /// <summary>
        /// 0 means no limit, and OnApplyTemplate then leaves the template text box's MaxLength
        /// untouched.
        /// </summary>
        private int maxLength = 0;
        /// <summary>
        /// Read by ListValue, which sorts the raw strings before wrapping them in items.
        /// </summary>
        private bool sorted = false;
        private bool fontUnderline = false;
        private bool fontStrikethrough = false;
        /// <summary>
        /// Turns true on the first Height change, so only that first height sets MaxDropDownHeight.
        /// </summary>
        private bool trueHeightParsed = false;
        
        public ComboBox()
        {
            this.controls = new ControlList(this);
            this.IsEditable = true;
            this.ContextMenu = Utils.CreatePopupMenu(this);
            Application.InitializeStyle(this);
        }

        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
        {
            base.OnPropertyChanged(e);
            if (e.Property == FrameworkElement.HeightProperty && !this.trueHeightParsed)
            {
                // Treats the first height given as the whole control including its list and
                // reserves one text line plus 2 for the edit part; for example, Height 120 with
                // Font.Height 13 gives MaxDropDownHeight 105. Later height changes, including the
                // one in OnApplyTemplate, leave the limit as it is.
                this.MaxDropDownHeight = ((double)e.NewValue) - (this.Font.Height + 2);
                this.trueHeightParsed = true;
            }
        }

        protected override void OnRenderSizeChanged(SizeChangedInfo sizeInfo)
        {
            base.OnRenderSizeChanged(sizeInfo);
            // In Simple style the template parts are placed by hand on PART_Canvas: the text box
            // takes one text line at the top, and the list border fills the rest below a 2-unit
            // gap.
            if (this.DropDownStyle == ComboBoxStyle.Simple)
            {
                Border border = this.Template.FindName("Border", this) as Border;
                Canvas canvas = this.Template.FindName("PART_Canvas", this) as Canvas;
                TextBox textbox = this.Template.FindName("PART_EditableTextBox", this) as TextBox;
                Border textboxborder = this.Template.FindName("ScrollViewerBorder", this) as Border;
                ScrollViewer scroller = this.Template.FindName("PART_Scroller", this) as ScrollViewer;

                if (border != null && canvas != null && textbox != null && scroller != null)
                {
                    // Example: a 200 by 120 border with 1-unit edges gives a 198 by 118 canvas;
                    // with Font.Height 13 the text box is 198 by 15 at (0,0) and the list border
                    // 198 by 101 at (0,17).
                    double w = border.ActualWidth - border.BorderThickness.Left - border.BorderThickness.Right;
                    double h = border.ActualHeight - border.BorderThickness.Top - border.BorderThickness.Bottom;
                    double textboxHeight = this.Font.Height + 2;
                    canvas.Width = w;
                    canvas.Height = h;
                    textbox.Width = w;
                    textbox.Height = textboxHeight;
                    textboxborder.Width = w;
                    textboxborder.Height = h - textboxHeight - 2;
                    Canvas.SetLeft(textbox, 0);
                    Canvas.SetTop(textbox, 0);
                    Canvas.SetLeft(textboxborder, 0);
                    Canvas.SetTop(textboxborder, textboxHeight+2);
                }
            }
        }
        
        /// <summary>
        /// This hook and the three after it are empty, and nothing in this class calls them; they
        /// do something only when a subclass overrides them and other code calls them.
        /// </summary>
        protected internal virtual void OnDropDownClosed(EventArgs e)
        {
            
        }

        protected internal virtual void OnDropDown(EventArgs arg)
        {
        }

        protected internal virtual void OnSelectedIndexChanged(EventArgs arg)
        {
            
        }

        protected internal virtual void OnSelectionChangeCommitted(EventArgs arg)
        {
        }

        protected override void OnSelectionChanged(SelectionChangedEventArgs arg)
        {
            base.OnSelectionChanged(arg);
            // Copies the control's Text (SelectedText) into the Simple-style text box after the
            // base selection handling; in other styles textbox is null and only the base runs.
            if (this.textbox != null)
            {
                this.textbox.Text = this.SelectedText;
            }
        }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            // In Simple style the text box is stored and Return is hooked so typed text can pick
            // an item; the other styles are sized to one text line plus 2.
            if (this.DropDownStyle == ComboBoxStyle.Simple)
            {
                this.textbox = this.Template.FindName("PART_EditableTextBox", this) as TextBox;
                if (textbox != null)
                    this.textbox.KeyDown += TextBoxKeyDown;
            }
            else
            {
                this.Height = this.Font.Height + 2;
            }
            // A MaxLength set before the template existed had no text box to reach, so it is
            // applied here once the part exists.
            if (this.maxLength != 0)
            {
                TextBox textbox = this.Template.FindName("PART_EditableTextBox", this) as TextBox;
                if (textbox != null)
                {
                    textbox.MaxLength = this.maxLength;
                }
            }
        }

        /// <summary>Hands the WPF preview key event on to PreviewKeyDown handlers as a KeyEventArgs.</summary>
        protected override void OnPreviewKeyDown(System.Windows.Input.KeyEventArgs e)
        {
            base.OnPreviewKeyDown(e);
            if (this.PreviewKeyDown != null)
                this.PreviewKeyDown(this, new KeyEventArgs(e, this));
        }

        private void TextBoxKeyDown(object sender, System.Windows.Input.KeyEventArgs e)
        {
            // On Return the selection is cleared, then the typed text is compared
            // case-insensitively with each item's content as a string; the first match is
            // selected, and with no match nothing stays selected. Each item is cast to
            // ComboBoxItem, which holds for the SortableComboBoxItem wrappers made by AddItem.
            if (e.Key == System.Windows.Input.Key.Return)
            {
                string enteredItem = this.textbox.Text.ToLower();
                this.SelectedItem = null;
                foreach (ComboBoxItem i in this.Items)
                {
                    if (enteredItem.Equals(Convert.ToString(i.Content).ToLower()))
                    {
                        this.SelectedItem = i;
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Empty public hook; no code in this class calls it.
        /// </summary>
        public virtual void OnTextChanged(EventArgs arg)
        {
        }

        protected override void OnToolTipOpening(ToolTipEventArgs e)
        {
            Object tip = this.ToolTip;
            // A string tip containing the two characters backslash and n is replaced, before the
            // base opens it, by a tool tip built by Utils.CreateToolTip. The replacement is stored
            // in ToolTip, so it is no longer a string and later openings skip the rebuild.
            if (tip != null && tip is String && (tip as String).IndexOf("\\n") != -1)
            {
                this.ToolTip = Utils.CreateToolTip(tip);
            }
            base.OnToolTipOpening(e);
        }

        /// <summary>
        /// These Raise methods let other runtime code fire the CLR events declared above; each one
        /// does nothing when there are no subscribers.
        /// </summary>
        protected internal virtual void RaiseClickEvent(EventArgs arg)
        {
            if (this.Click != null)
            {
                this.Click(this, arg);
            }
        }

        protected internal virtual void RaiseKeyDownEvent(EventArgs arg)
        {
            if (this.KeyDown != null)
            {
                this.KeyDown(this, arg);
            }
        }

        protected internal virtual void RaiseTextChangedEvent(EventArgs arg)
        {
            if (this.TextChanged != null)
            {
                this.TextChanged(this, arg);
            }
        }
        #region Properties

        [System.ComponentModel.Browsable(false)]
        public ComboBoxStyle DropDownStyle
        {
            get
            {
                return this.dropdownStyle;
            }
            set
            {
                // The field is stored before Style is changed, so OnApplyTemplate already sees the
                // new style when the new template is applied.
                this.dropdownStyle = value;
                // DropDown and Simple are editable and any other style is not; Simple then
                // switches Style to the SimpleComboBox resource (null if that resource is not
                // found) and sets IsEditable back to false.
                this.IsEditable = value == ComboBoxStyle.DropDown || value == ComboBoxStyle.Simple;
                if (value == ComboBoxStyle.Simple)
                {
                    this.Style = System.Windows.Application.Current.TryFindResource("SimpleComboBox") as Style;
                    this.IsEditable = false;
                }
            }
        }

        [System.ComponentModel.Browsable(false)]
        public bool DroppedDown
        {
             get
             {
                 return this.IsDropDownOpen;
             }
        }

        public string ListValue
        {
            get
            {
                return this.listValue;
            }
            set
            {
                this.listValue = value;
                // In the designer only the string is stored; at run time every assignment clears
                // the list and rebuilds it, so items added in any other way are lost.
                if (!System.ComponentModel.DesignerProperties.GetIsInDesignMode(this))
                {
                    this.Items.Clear();
                    if (!String.IsNullOrEmpty(value))
                    {
                        // Items are separated by the literal text "&#8629;"; empty entries are
                        // kept, so "a&#8629;&#8629;b" gives three items including an empty one.
                        String[] items = value.Split(new string[] { "&#8629;" }, StringSplitOptions.None);
                        // With Sorted on, the raw strings are sorted with the default string
                        // comparison before wrapping, which gives the same order as Sorted's sort
                        // by item content.
                        if (this.sorted) Array.Sort(items);
                        foreach (String item in items)
                        {
                            this.AddItem(item);
                        }
                    }
                }                   
            }
        }

        [System.ComponentModel.Browsable(false)]
        public int MaxLength
        {
            get
            {
                return this.maxLength;
            }
            set
            {
                this.maxLength = value;
                // Before a template is applied FindTextBox returns null, and the value waits in
                // maxLength until OnApplyTemplate applies it.
                TextBox textbox = this.FindTextBox();
                if (textbox != null)
                {
                    textbox.MaxLength = value;
                }
            }
        }

        [System.ComponentModel.Browsable(false)]
        public string SelectedText
        {
            get
            {
                // Returns and sets the whole control Text through Utils, not only the highlighted
                // part of the edit box.
                return Text;
            }
            set
            {
                this.Text = value;
            }
        }

        [System.ComponentModel.Browsable(false)]
        public int SelectionStart
        {
            get
            {
                // Without an applied template there is no text box, so the getter reports 0 and
                // the setter does nothing.
                TextBox textbox = this.FindTextBox();
                if (textbox != null)
                {
                    return textbox.SelectionStart;
                }
                else
                {
                    return 0;
                }
            }
            set
            {
                TextBox textbox = this.FindTextBox();
                if (textbox != null)
                    textbox.SelectionStart = value;
            }
        }

        [System.ComponentModel.Browsable(false)]
        public int SelectionLength
        {
            get
            {
                TextBox textbox = this.FindTextBox();
                return textbox != null ? textbox.SelectionLength : 0;
            }
        }

        [System.ComponentModel.Browsable(false)]
        public bool Sorted
        {
            get
            {
                return this.sorted;
            }
            set
            {
                this.sorted = value;
                // Turning Sorted on sorts the current items by content through
                // SortableComboBoxItem.CompareTo and adds them back in that order; turning it off
                // keeps the current order and only affects later ListValue assignments.
                if (value)
                {
                    SortableComboBoxItem[] items = new SortableComboBoxItem[this.Items.Count];
                    for (int i = 0; i < this.Items.Count; i++)
                    {
                        items[i] = this.Items[i] as SortableComboBoxItem;
                    }
                    Array.Sort(items);
                    this.Items.Clear();
                    foreach (SortableComboBoxItem item in items)
                    {
                        this.Items.Add(item);
                    }
                }
            }
        }


        /// <summary>
        /// Reads and writes the WPF ComboBox.Text directly, skipping the Text property below that
        /// goes through Utils.
        /// </summary>
        public String TextInternal
        {
            get
            {
                return base.Text;
            }
            set
            {
                base.Text = value;
            }
        }

        protected virtual void AddItem(Object val)
        {
            // Items that are already wrapped are added as they are; any other value becomes the
            // Content of a new SortableComboBoxItem, which is told whether the style is Simple so
            // it can keep its highlight in step with selection.
            if (val is SortableComboBoxItem)
            {
                this.Items.Add(val);
                return;
            }
            SortableComboBoxItem item = new SortableComboBoxItem(this.dropdownStyle == ComboBoxStyle.Simple);
            item.Content = val;
            this.Items.Add(item);
        }

        public void SelectAll()
        {
            TextBox textbox = this.FindTextBox();
            if (textbox != null)
                textbox.SelectAll();
        }

        public TextBox FindTextBox()
        {
            // Returns null until a template has been applied; every text-box member in this class
            // depends on that check.
            var t= this.Template;
            if (t != null)
            {
                return t.FindName("PART_EditableTextBox", this) as TextBox;
            }
            return null;
        }

        
        
        public string BaseTypeName
        {
            get;
            set;
        }

        public string StatusText
        {
            get;
            set;
        }

        public bool FontUnderline
        {
            get
            {
                return this.fontUnderline;
            }
            set
            {
                this.fontUnderline = value;
                // Rebuilds the items by assigning ListValue again, which clears the list and its
                // selection first; if ListValue is empty, the items are left alone.
                if (!String.IsNullOrEmpty(this.listValue))
                    ListValue = this.listValue;
            }
        }

        public bool FontStrikethrough
        {

            get
            {
                return this.fontStrikethrough;
            }
            set
            {
                this.fontStrikethrough = value;
                if (!String.IsNullOrEmpty(this.listValue))
                    ListValue = this.listValue;
            }
        }

        #endregion

        #region IControl Members

        [System.ComponentModel.Browsable(false)]
        public double Bottom
        {
            // Reads the bottom edge, the top position plus the height.
            get
            {
                return Utils.GetBottom(this);
            }
            set
            {
                Utils.SetBottom(this, value);
            }
        }

        [System.ComponentModel.Browsable(false)]
        public ControlList Controls
        {
            get
            {
                return this.controls;
            }
        }
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.TypeConverter(typeof(System.Drawing.ColorConverter))]
        public System.Drawing.Color BackColor
        {
            get
            {
                // A color set through this property takes precedence; otherwise the current color
                // is read back from the control through Utils.
                if (!this.backColor.IsEmpty)
                {
                    return this.backColor;
                }
                else
                {
                    return Utils.GetBackColor(this);
                }
            }
            set
            {
                this.backColor = value;
                Utils.SetBackColor(this, value);
            }
        }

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

        [System.ComponentModel.Browsable(false)]
        public bool Focused
        {
            // A plain stored flag; nothing in this class links it to WPF keyboard focus.
            get;
            set;
        }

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

        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.TypeConverter(typeof(System.Drawing.ColorConverter))]
        public System.Drawing.Color ForeColor
        {
            get
            {
                // Same rule as BackColor: a set color takes precedence, and otherwise Utils reads
                // it from the control.
                if (!this.foreColor.IsEmpty)
                {
                    return this.foreColor;
                }
                else
                {
                    return Utils.GetForeColor(this);
                }
            }
            set
            {
                this.foreColor = value;
                Utils.SetForeColor(this, value);
            }
        }

        public string InternalName
        {
            get;
            set;
        }

        [System.ComponentModel.Browsable(false)]
        public IntPtr Handle
        {
            get
            {
                // A WPF element has no window handle of its own, so this always reports
                // IntPtr.Zero.
                return IntPtr.Zero;
            }
        }

        [System.ComponentModel.Browsable(false)]
        public bool IsDisposed
        {
            // Set only by Dispose in this class; nothing here reads it.
            get;
            set;
        }

        [System.ComponentModel.Browsable(false)]
        public double Left
        {
            get
            {
                return Utils.GetLeft(this);
            }
            set
            {
                Utils.SetLeft(this, value);
            }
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
                // Goes through FindForm, which asks Form.FindForm for the form that contains this
                // control.
                return this.FindForm();
            }
        }

        [System.ComponentModel.Browsable(false)]
        public double Right
        {
            get
            {
                return Utils.GetRight(this);
            }
            set
            {
                Utils.SetRight(this, value);
            }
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
            get
            {
                return Utils.GetTop(this);
            }
            set
            {
                Utils.SetTop(this, value);
            }
        }

        [System.ComponentModel.Browsable(false)]
        int IControl.TabIndex
        {
            get
            {
                return base.TabIndex;
            }
            set
            {
                base.TabIndex = value;
            }
        }

        [System.ComponentModel.Browsable(false)]
        object IControl.ToolTip
        {
            get
            {
                return base.ToolTip;
            }
            set
            {
                base.ToolTip = value;
            }
        }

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

        public void BringToFront()
        {
            Utils.BringToFront(this);
        }

        public void DoDragDrop(Object value, DragDropEffects effects)
        {
            // DragDrop.DoDragDrop blocks until the drag operation ends.
            DragDrop.DoDragDrop(this, value, effects);
        }

        public void Dispose()
        {
            // Only sets the flag; no handlers or resources are released.
            this.IsDisposed = true;
        }

        public Form FindForm()
        {
            return Form.FindForm(this);
        }

        public void Hide()
        {
            // Hide and Show both go through the Visible property, and so through Utils.SetVisible.
            this.Visible = false;
        }

        /// <summary>
        /// Invalidate, SetStyle, Refresh and Update are empty, so calls to them have no effect.
        /// </summary>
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
            this.Visible = true;
        }

        public void Update()
        {
        }
        #region Unused events

        /// <summary>
        /// None of these are declared with override, so WPF's own event dispatch never reaches
        /// them, even where a name matches a WPF handler; they run only when called directly.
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

        public virtual void OnValidating(System.ComponentModel.CancelEventArgs args)
        {
        }

        #endregion

        #endregion
    }
}
