/*
 * Provides a WPF Label that also offers a Windows Forms-style control surface through IControl and
 * ITextControl. Most position, size, colour, font, visibility and text members forward to static
 * Utils helpers. BackColor and ForeColor also keep their last assigned value. TextAlign turns a
 * nine-way ContentAlignment into separate vertical and horizontal content alignments. TextInternal
 * builds what is shown: text without '&' becomes a wrapping TextBlock bound to the label's font,
 * colour and decoration properties, and text with '&' is passed to a helper that also reports a
 * mnemonic key. The event hooks and several methods such as Invalidate, Refresh and Update have
 * empty bodies.
 */
namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Data;
    using System.Windows.Input;
    using System.Windows.Media;
    using Color = System.Drawing.Color;

    public class Label : System.Windows.Controls.Label, ITextControl, IControl
    {
        /// <summary>
        /// Reuses TextBlock's TextDecorations property through AddOwner, so the label stores the
        /// same kind of value that TextInternal binds onto its inner TextBlock.
        /// </summary>
        public static DependencyProperty TextDecorationsProperty;
        private ContentAlignment textAlignment;
        private ControlList controls;
        private string text;
        private Color backColor;
        private Color foreColor;

        static Label()
        {
            // Points the default style key at the base WPF Label type, so this subclass takes on
            // the standard Label style and template.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(Label), new FrameworkPropertyMetadata(typeof(System.Windows.Controls.Label)));
            TextDecorationsProperty = System.Windows.Controls.TextBlock.TextDecorationsProperty.AddOwner(typeof(Label));
        }

        public Label()
        {
            // Stays Key.None until TextInternal parses a key from text containing '&'.
            Mnemonic = Key.None;
            controls = new ControlList(this);
            // The label cannot take keyboard focus.
            this.Focusable = false;
            Application.InitializeStyle(this);
        }

        public Key Mnemonic { get; set; }

        public TextDecorationCollection TextDecorations
        {
            get
            {
                return (TextDecorationCollection)GetValue(TextDecorationsProperty);
            }
            set
            {
                SetValue(TextDecorationsProperty, value);
            }
        }

        public ContentAlignment TextAlign
        {
            get
            {
                return textAlignment;
            }
            set
            {
                // The value is stored even when no case below matches, and in that case the
                // alignments are left as they were.
                textAlignment = value;
                switch (value)
                {
                    // The name's first word sets the vertical alignment and the second sets the
                    // horizontal one, so MiddleRight gives Center vertically and Right
                    // horizontally.
                    case ContentAlignment.TopLeft:
                        VerticalContentAlignment = VerticalAlignment.Top;
                        HorizontalContentAlignment = HorizontalAlignment.Left;
                        break;

                    case ContentAlignment.TopCenter:
                        VerticalContentAlignment = VerticalAlignment.Top;
                        HorizontalContentAlignment = HorizontalAlignment.Center;
                        break;

                    case ContentAlignment.TopRight:
                        VerticalContentAlignment = VerticalAlignment.Top;
                        HorizontalContentAlignment = HorizontalAlignment.Right;
                        break;

                    case ContentAlignment.MiddleLeft:
                        VerticalContentAlignment = VerticalAlignment.Center;
                        HorizontalContentAlignment = HorizontalAlignment.Left;
                        break;

                    case ContentAlignment.MiddleCenter:
                        VerticalContentAlignment = VerticalAlignment.Center;
                        HorizontalContentAlignment = HorizontalAlignment.Center;
                        break;

                    case ContentAlignment.MiddleRight:
                        VerticalContentAlignment = VerticalAlignment.Center;
                        HorizontalContentAlignment = HorizontalAlignment.Center;
                        HorizontalContentAlignment = HorizontalAlignment.Right;
                        break;

                    case ContentAlignment.BottomLeft:
                        VerticalContentAlignment = VerticalAlignment.Bottom;
                        HorizontalContentAlignment = HorizontalAlignment.Left;
                        break;

                    case ContentAlignment.BottomCenter:
                        VerticalContentAlignment = VerticalAlignment.Bottom;
                        HorizontalContentAlignment = HorizontalAlignment.Center;
                        break;

                    case ContentAlignment.BottomRight:
                        VerticalContentAlignment = VerticalAlignment.Bottom;
                        HorizontalContentAlignment = HorizontalAlignment.Right;
                        break;
                }
            }
        }

        /// <summary>
        /// Sets the displayed content, while the public Text property goes through Utils. The
        /// getter returns the stored string only on the branch without '&amp;'.
        /// </summary>
        public string TextInternal
        {
            get
            {
                return text;
            }
            set
            {
                // Text without '&' is shown in a fresh wrapping TextBlock that replaces the
                // previous content.
                if (value.IndexOf("&") == -1)
                {
                    System.Windows.Controls.TextBlock l = new System.Windows.Controls.TextBlock();
                    text = value;
                    l.Text = value;
                    l.TextWrapping = System.Windows.TextWrapping.Wrap;
                    Content = l;
                    // Binds the TextBlock to the label's own properties, so a later change to the
                    // label's foreground, font or decorations reaches the text already shown.
                    BindProperty("Foreground", System.Windows.Controls.TextBlock.ForegroundProperty, l);
                    BindProperty("FontFamily", System.Windows.Controls.TextBlock.FontFamilyProperty, l);
                    BindProperty("FontSize", System.Windows.Controls.TextBlock.FontSizeProperty, l);
                    BindProperty("FontStyle", System.Windows.Controls.TextBlock.FontStyleProperty, l);
                    BindProperty("FontWeight", System.Windows.Controls.TextBlock.FontWeightProperty, l);
                    BindProperty("TextDecorations", System.Windows.Controls.TextBlock.TextDecorationsProperty, l);
                }
                else
                {
                    string key;
                    // The helper returns the content and the mnemonic key text. The key must not
                    // be null, because its Length is read next.
                    Content = Utils.CreateStackPanelForText(this, value, out key);
                    if (key.Length > 0)
                    {
                        try
                        {
                            // Upper-casing turns a letter such as "s" into "S", which names Key.S.
                            // A parse failure is swallowed and the earlier Mnemonic is kept.
                            Mnemonic = (Key)Enum.Parse(typeof(Key), key.ToUpper());
                        }
                        catch { }
                    }
                }
            }
        }

        private void BindProperty(string propertyName, DependencyProperty property, FrameworkElement elmt)
        {
            Binding b = new Binding(propertyName);
            // Setting Source makes each path resolve against this label; without it the binding
            // would resolve against the TextBlock's DataContext.
            b.Source = this;
            elmt.SetBinding(property, b);
        }

        public string BaseTypeName { get; set; }

        public string StatusText { get; set; }

        /// <summary>
        /// The getter always returns false. Setting true appends an underline to a copy of the
        /// current collection, and each repeated true adds one more. Setting false removes nothing.
        /// </summary>
        public bool FontUnderline
        {
            get
            {
                return false;
            }
            set
            {
                if (value)
                {
                    // The current collection is copied and the copy assigned back, so the stored
                    // collection is never changed in place.
                    var tc = TextDecorations.Clone();
                    var td = new System.Windows.TextDecoration();
                    td.Location = TextDecorationLocation.Underline;
                    tc.Add(td);
                    TextDecorations = tc;
                }
            }
        }

        /// <summary>
        /// Same pattern as FontUnderline but with a strikethrough: the getter is always false, only
        /// true has an effect, and each true adds one more decoration.
        /// </summary>
        public bool FontStrikethrough
        {
            get
            {
                return false;
            }
            set
            {
                if (value)
                {
                    var tc = TextDecorations.Clone();
                    var td = new System.Windows.TextDecoration();
                    td.Location = System.Windows.TextDecorationLocation.Strikethrough;
                    tc.Add(td);
                    TextDecorations = tc;
                }
            }
        }

        #region IControl Members

        [Browsable(false)]
        public double Bottom
        {
            get
            {
                // Bottom is the top coordinate plus the current height; assigning it moves the label.
                return Utils.GetBottom(this);
            }
            set
            {
                Utils.SetBottom(this, value);
            }
        }

        [Browsable(false)]
        public ControlList Controls
        {
            get
            {
                return controls;
            }
        }

        [Browsable(false),TypeConverter(typeof(System.Drawing.ColorConverter))]
        public Color BackColor
        {
            // Returns the last assigned colour. Once the stored colour is Color.Empty, whether
            // from never being set or from assigning Empty, the getter asks Utils for the colour
            // actually in use.
            get
            {
                if (!backColor.IsEmpty)
                    return backColor;

                return Utils.GetBackColor(this);
            }
            set
            {
                // The value is cached before being applied, so the getter returns exactly what was
                // assigned while it is not Empty.
                backColor = value;
                Utils.SetBackColor(this, value);
            }
        }

        [Browsable(false)]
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
        /// Plain stored flag that is not linked to WPF keyboard focus.
        /// </summary>
        [Browsable(false)]
        public bool Focused { get; set; }

        [Browsable(false)]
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

        [Browsable(false), TypeConverter(typeof(System.Drawing.ColorConverter))]
        public Color ForeColor
        {
            get
            {
                // Same caching as BackColor: a non-empty assigned colour wins over the one read
                // back through Utils.
                if (!foreColor.IsEmpty)
                    return foreColor;

                return Utils.GetForeColor(this);
            }

            set
            {
                foreColor = value;
                Utils.SetForeColor(this, value);
            }
        }

        public string InternalName { get; set; }

        [Browsable(false)]
        public IntPtr Handle
        {
            // There is no native window handle, so IntPtr.Zero is always returned.
            get
            {
                return IntPtr.Zero;
            }
        }

        /// <summary>
        /// Only Dispose sets this flag. Nothing in this class reads it.
        /// </summary>
        [Browsable(false)]
        public bool IsDisposed { get; set; }

        [Browsable(false)]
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

        [Browsable(false)]
        public IControl ParentControl
        {
            get { return Utils.GetParentControl(this); }

            set { Utils.SetParentControl(this, value); }
        }

        [Browsable(false)]
        public Form ParentForm
        {
            // Same result as FindForm, which asks Form for the form containing this label.
            get 
            {
                return FindForm();
            }
        }

        [Browsable(false)]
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

        [Browsable(false)]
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

        [Browsable(false)]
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

        [Browsable(false)]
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

        [Browsable(false)]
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

        /// <summary>
        /// The explicit IControl members below pass straight through to the WPF base properties.
        /// </summary>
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

        [Browsable(false)]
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
            // Changing the stacking order is left to Utils.
            Utils.BringToFront(this);
        }

        public void DoDragDrop(object value, DragDropEffects effects)
        {
            // WPF's DragDrop.DoDragDrop does not return until the drag operation has finished.
            System.Windows.DragDrop.DoDragDrop(this, value, effects);
        }

        /// <summary>
        /// Only marks the label as disposed; nothing is released or detached.
        /// </summary>
        public void Dispose()
        {
            IsDisposed = true;
        }

        public Form FindForm()
        {
            // Searches for the form through Form.FindForm with this label as the starting point.
            return Form.FindForm(this);
        }

        /// <summary>
        /// Hide and Show only set Visible, which goes through Utils.
        /// </summary>
        public void Hide()
        {
            Visible = false;
        }

        /// <summary>
        /// Invalidate, SetStyle, Refresh and Update have empty bodies, so calling them changes
        /// nothing.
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
            Visible = true;
        }

        public void Update()
        {
        }


        /// <summary>
        /// The On... hooks below are empty virtual methods that subclasses can override; the base
        /// implementations do nothing.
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

        /// <summary>
        /// Empty, so any cancellation flag in the arguments is left as it was passed in.
        /// </summary>
        public virtual void OnValidating(CancelEventArgs args)
        {
        }

        #endregion
    }
}
