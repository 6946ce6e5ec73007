/*
 * Provides a Telerik grid column whose cells show bound values as text and are edited through an
 * editable RadComboBox filled from a list of strings. Setting BindingPath builds the data binding
 * and both the display and the edit templates. CreateCellElement and CreateCellEditElement then
 * style each cell from the parent ExtendedDataGrid's per-cell properties, and they expect that
 * grid to be the column's parent. The list is one ObservableCollection, shared by the items field,
 * the Items property and every edit combo's ItemsSource, so Add, Insert, RemoveAt, Clear, Sort and
 * FormatItems reach open dropdowns. Combo selection and drop-down events are forwarded to OnChange
 * and OnDropDown.
 */
using System;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Windows;
using System.Windows.Data;
using System.Windows.Media;
using System.Windows.Controls;
using Elmerio.TD.Common;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;
using Elmerio.TD.Runtime.SalSystem;

namespace Elmerio.TD.Runtime.Wpf.Emulation.DataGrid
{
    public class DropDownColumn : Telerik.Windows.Controls.GridViewBoundColumnBase, IDataGridComboColumn
    {        
        /// <summary>
        /// Registered once in the static constructor. Its metadata default is a single collection
        /// that every instance would share, so the instance constructor replaces it per column.
        /// </summary>
        public static DependencyProperty ItemsProperty;
        /// <summary>
        /// Raised from HandleDrop each time an edit combo opens its list. Handlers may refill the
        /// items, for example through Clear and Add.
        /// </summary>
        public event EventHandler OnDropDown;
        private string bindPath;
        private ObservableCollection<string> items;
        private Font font;

        static DropDownColumn()
        {
            ItemsProperty = DependencyProperty.Register("Items",
                 typeof(ObservableCollection<string>), typeof(DropDownColumn),
                 new FrameworkPropertyMetadata(new ObservableCollection<string>(), FrameworkPropertyMetadataOptions.AffectsRender));
        }
         
        /// <summary>
        /// -1 means no length limit is pushed into the edit combo's text box. Any other value,
        /// including 0, is applied as TextBox.MaxLength.
        /// </summary>
        private int maxDataLength = -1;
        public DropDownColumn()
        {
            // The column's own collection is stored in ItemsProperty so that Items, the list
            // methods and the combo's ItemsSource all work on this one object, not on the shared
            // metadata default.
            this.items = new ObservableCollection<string>();
            this.SetValue(ItemsProperty, items);
            // Edits start on a click in the current cell, typing in the combo is allowed, and the
            // list opens on focus. AllowTextEditing and AutoDropDown are read again each time an
            // edit element is created.
            this.IsCustomSortingEnabled = true;
            this.AllowTextEditing = true;
            this.AutoDropDown = true;
            this.EditTriggers = GridViewEditTriggers.CurrentCellClick;
            this.HeaderTextAlignment = TextAlignment.Center;
        }

        public int MaxLength
        {
            get { return maxDataLength; }
            set { maxDataLength = value; }
        }

        public override FrameworkElement CreateCellElement(GridViewCell cell, object dataItem)
        {
            TextBlock element;
            ExtendedDataGrid control;
            CellProperties props;
            System.Drawing.Color color;            

            // Builds the read-only cell. A per-cell foreground colour wins; otherwise read-only
            // columns get a fixed blue and editable ones inherit the grid's foreground. The cast
            // assumes the base returns a TextBlock and that Parent is an ExtendedDataGrid,
            // otherwise later member access fails.
            element = base.CreateCellElement(cell, dataItem) as TextBlock;

            control = this.Parent as ExtendedDataGrid;
            props = control.GetCellProperties(cell);

            if ((color = (System.Drawing.Color)props[CellProperty.CellForeColor]) != System.Drawing.Color.Empty)
            {
                // FromRgb always produces an opaque colour, so Transparent (alpha 0) would
                // otherwise be drawn as opaque white. It is mapped to the transparent brush
                // instead.
                if (color == System.Drawing.Color.Transparent)
                    element.Foreground = System.Windows.Media.Brushes.Transparent;
                else
                {
                    element.Foreground = new System.Windows.Media.SolidColorBrush(
                                System.Windows.Media.Color.FromRgb(color.R, color.G, color.B));
                }
            }
            else if (IsReadOnly)
            {
                element.Foreground = new System.Windows.Media.SolidColorBrush(
                                System.Windows.Media.Color.FromRgb(0, 107, 245)); //navy blue
            }
            else
                element.Foreground = control.Foreground;

            // Empty means no per-cell back colour, and the cell background is then left as it is.
            // Alpha is dropped here, so only opaque colours come out right.
            if ((color = (System.Drawing.Color)props[CellProperty.CellBackColor]) != System.Drawing.Color.Empty)
            {
                cell.Background = new System.Windows.Media.SolidColorBrush(
                                System.Windows.Media.Color.FromRgb(color.R, color.G, color.B));
            }

            if (this.font != null)
            {
                Utils.SetFont(element, this.font);                
            }

            element.TextAlignment = this.TextAlignment;
            cell.HorizontalContentAlignment = HorizontalAlignment.Stretch;

            return element;
        }

        public override FrameworkElement CreateCellEditElement(GridViewCell cell, object dataItem)
        {
            ExtendedDataGrid control;
            CellProperties props;
            System.Drawing.Color color;

            // Returns null, not a combo, if the base does not create a RadComboBox, and then no
            // styling or event wiring happens.
            RadComboBox element = base.CreateCellEditElement(cell, dataItem) as RadComboBox;

            if (element != null)
            {
                if (maxDataLength != -1)
                { 
                    // The combo's PART_EditableTextBox exists only after its template is applied,
                    // so setting the limit is queued at ApplicationIdle. If the combo still has no
                    // visual children by then, no limit is set.
                    element.Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.ApplicationIdle, new Action(delegate()
                    {
                        int index = VisualTreeHelper.GetChildrenCount(element);
                        if (index > 0) 
                        {
                            FrameworkElement child = VisualTreeHelper.GetChild(element, 0) as FrameworkElement;
                            TextBox comboTextBox = (TextBox) child.FindName("PART_EditableTextBox");
                            if (comboTextBox != null)
                            {
                                comboTextBox.SetValue(System.Windows.Controls.TextBox.MaxLengthProperty, maxDataLength);
                            }
                        }
                    }));
                }

                control = this.Parent as ExtendedDataGrid;
                props = control.GetCellProperties(cell);

                if ((color = (System.Drawing.Color)props[CellProperty.CellForeColor]) != System.Drawing.Color.Empty)
                {
                    element.Foreground = new System.Windows.Media.SolidColorBrush(
                                  System.Windows.Media.Color.FromRgb(color.R, color.G, color.B));
                }
                else if (IsReadOnly)
                {
                    element.Foreground = new System.Windows.Media.SolidColorBrush(
                                  System.Windows.Media.Color.FromRgb(0, 107, 245)); //navy blue
                }
                else
                    element.Foreground = control.Foreground;

                color = (System.Drawing.Color)props[CellProperty.CellBackColor];
                if ((color = (System.Drawing.Color)props[CellProperty.CellBackColor]) != System.Drawing.Color.Empty)
                {
                    cell.Background = new System.Windows.Media.SolidColorBrush(
                                    System.Windows.Media.Color.FromRgb(color.R, color.G, color.B));
                }

                if (this.font != null)
                {
                    Utils.SetFont(element, this.font);
                }

                if (!string.IsNullOrEmpty(this.ToolTip as string))
                    element.ToolTip = this.ToolTip;

                // Sets alignment, flow direction and enabling on the combo itself. A read-only
                // column disables the combo, so its list cannot be opened.
                SetAlignment(element);

                element.FlowDirection = this.FlowDirection;
                element.IsEnabled = !IsReadOnly;
                element.IsEditable = true;

                bool useNegativeLogic = AllowTextEditing;

                //negative logic
                    element.IsReadOnly = !useNegativeLogic;

                element.OpenDropDownOnFocus = AutoDropDown;
                // Points at the shared collection, so later changes to the items appear in this
                // combo without a rebind.
                element.ItemsSource = items;
                element.CanAutocompleteSelectItems = true;
                element.CanKeyboardNavigationSelectItems = true;
                element.MaxDropDownHeight = 300;
                element.StaysOpenOnEdit = true;

                // Handlers are attached to each new edit element. Selection changes reach
                // OnChange, and opening the list runs HandleDrop.
                element.SelectionChanged += new SelectionChangedEventHandler(ComboSelectionChanged);
                element.DropDownOpened += new EventHandler(HandleDrop);
            }

            return element;
        }

        //only to work around alignment in open dropdown window
        private void SetAlignment(RadComboBox combo)
        {
            HorizontalAlignment align;
            switch (this.TextAlignment)
            {
                // Justify has no horizontal equivalent and becomes Stretch. Any other value falls
                // back to Left.
                case System.Windows.TextAlignment.Left:
                    align = HorizontalAlignment.Left; break;
                case System.Windows.TextAlignment.Center:
                    align = HorizontalAlignment.Center; break;
                case System.Windows.TextAlignment.Right:
                    align = HorizontalAlignment.Right; break;
                case System.Windows.TextAlignment.Justify:
                    align = HorizontalAlignment.Stretch; break;
                default:
                    align = HorizontalAlignment.Left; break;
            }
            combo.HorizontalContentAlignment = align;
        }

        private void HandleDrop(object sender, EventArgs e)
        {
            // Keeps the text typed before opening. If an OnDropDown handler clears the combo's
            // text, for instance by rebuilding the list, and there was text before, it is put
            // back. With no handler attached, nothing is done.
            if (OnDropDown != null)
            {
                RadComboBox combo = sender as RadComboBox;
                string text = combo.Text;
                OnDropDown(sender, e);
                if (string.IsNullOrEmpty(combo.Text) && !string.IsNullOrEmpty(text))
                    combo.Text = text;
            }
        }

        public ObservableCollection<string> Items
        {
            get
            {
                return (ObservableCollection<string>)GetValue(ItemsProperty);
            }
        }

        private void ComboSelectionChanged(object sender, SelectionChangedEventArgs e)
        {            
            // Selection changes raised before the combo is loaded, such as while its binding first
            // sets the value, are not forwarded to OnChange.
            if ((sender as RadComboBox).IsLoaded && OnChange != null)
                OnChange(sender, e);
        }

        /// <summary>
        /// Changes the shared collection, so any open edit combo sees the change at once. Index
        /// checks are those of ObservableCollection.
        /// </summary>
        public void Add(string item)
        {
            this.items.Add(item);
        }

        public void Insert(int index, string item)
        {
            this.items.Insert(index, item);
        }

        public void RemoveAt(int index)
        {
            this.items.RemoveAt(index);
        }

        public void Clear()
        {
            this.items.Clear();
        }

        public event EventHandler OnChange;
        public string ColumnId { get; set; }
        public VerticalAlignment VerticalAlignment { get; set; }

        public string BindingPath
        {
            get
            {
                return this.bindPath;
            }
            set
            {
                // Both templates and DataMemberBinding bind the same path through
                // DropDownValueConverter, so null values show as an empty string. The display cell
                // is a TextBlock and the edit cell a RadComboBox whose Text is bound two-way
                // through the converter.
                System.Windows.Data.Binding binding= new System.Windows.Data.Binding(value);
                binding.Converter = new DropDownValueConverter();

                this.DataMemberBinding = binding;

                this.bindPath = value;

                FrameworkElementFactory textFactory = new FrameworkElementFactory(typeof(TextBlock));
                textFactory.SetBinding(TextBlock.TextProperty, binding);

                DataTemplate template = new DataTemplate();
                template.VisualTree = textFactory;
                this.CellTemplate = template;
                this.CellTemplate.Seal();

                FrameworkElementFactory comboFactory = new FrameworkElementFactory(typeof(RadComboBox));

                comboFactory.SetBinding(RadComboBox.TextProperty, 
                    new System.Windows.Data.Binding(value){ Converter = new DropDownValueConverter()});

                DataTemplate editTemplate = new DataTemplate();
                editTemplate.VisualTree = comboFactory;
                this.CellEditTemplate = editTemplate;
                this.CellEditTemplate.Seal();
            }
        }

        public bool Visible
        {
            get
            {
                return this.IsVisible;
            }
            set
            {
                this.IsVisible = value;
            }
        }

        public string HeaderText
        {
            get
            {
                return this.Header as string;
            }
            set
            {
                this.Header = value;
            }
        }

        public double ColumnWidth
        {
            get
            {
                // Reads only the numeric part of the GridViewLength, whatever its unit type.
                return this.Width.Value;
            }
            set
            {
                this.Width = new GridViewLength(value);
            }
        }
        
        public string Format { get; set; }

        public Font Font
        {
            get
            {
                return this.font;
            }
            set
            {
                // Comparison is by reference, so a new Font with the same settings still causes a
                // rebind. Rebinding rebuilds every cell, and that is what applies the font; a
                // column not yet in an ExtendedDataGrid only keeps the font.
                if (value != this.font)
                {
                    this.font = value;
                    // The trick here is that the whole column will repaint
                    ((this.Parent as ExtendedDataGrid) as Telerik.Windows.Controls.DataControl)?.Rebind();
                }
            }
        }

        public FlowDirection FlowDirection { get; set; }

        public bool AutoDropDown { get; set; }

        public bool AllowTextEditing { get; set; }

        public void Sort()
        {
            // Sorts by the column's data type instead of as text: for an int column, "10", "9",
            // "100" becomes "9", "10", "100". Each item is rewritten as the converted value's
            // ToString, so "007" comes back as "7". With no DataType, nothing happens, and an item
            // that cannot be converted throws from Convert.ChangeType before the list is cleared.
            Type type = this.DataType;
            if (type != null)
            {
                // Nullable types are unwrapped because Convert.ChangeType cannot convert to
                // Nullable<T>.
                if (type.IsGenericType && type.GetGenericTypeDefinition() == typeof(Nullable<>))
                {
                    type = Nullable.GetUnderlyingType(type);
                }

                object[] tmp = new object[this.items.Count];
                for (int i=0; i<tmp.Length; i++) 
                    tmp[i] = Convert.ChangeType( this.items[i],  type);

                Array.Sort(tmp);
                this.items.Clear();

                for (int i = 0; i < tmp.Length; i++)
                    this.items.Add(tmp[i].ToString());
            }
        }

        public void FormatItems(Type dataType)
        {
            // Only DateTime lists are rewritten. Each string is parsed through SalDate and
            // replaced by the date's ToString text. For any other type, the items stay as they
            // are.
            if (dataType == typeof(DateTime))
            {                
                for (int i=0; i<this.items.Count; i++)
                {
                    string text = this.items[i];
                    SalDate date = SalDate.ToSalDate(text);
                    this.items[i] = date.Value.ToString();
                }
            }
        }

        public override bool IsReadOnly
        {
            get { return base.IsReadOnly; }
            set {
                // Read-only columns drop USE_CELL_FOR_REGULAR_NAVIGATION, so regular tab
                // navigation skips their cells. Clearing the flag sets it again. Other TabStopMode
                // bits are kept.
                base.IsReadOnly = value;
                if (value)
                    this.TabStopMode &= ~GridViewTabStop.USE_CELL_FOR_REGULAR_NAVIGATION;
                else
                    this.TabStopMode |= GridViewTabStop.USE_CELL_FOR_REGULAR_NAVIGATION;
            }
        }

        public object GetCellValue(int rowIdx)
        {
            // Delegates to the parent grid and assumes Parent is an ExtendedDataGrid.
            return (this.Parent as ExtendedDataGrid).GetCellValue(this, rowIdx);
        }

        TextAlignment IDataGridColumn.TextAlignment
        {
            get { return this.TextAlignment; }
            set { this.TextAlignment = value; }
        }

        bool IDataGridColumn.IsFrozen
        {
            get { return this.IsFrozen; }
        }

        object IDataGridColumn.ToolTip
        {
            get { return this.ToolTip; }
            set { this.ToolTip = value; }
        }

        internal class DropDownValueConverter : IValueConverter
        {
            public object Convert(object value, System.Type targetType, object parameter, System.Globalization.CultureInfo culture)
            {
                // Null turns into an empty string, so a cell or combo bound to a missing value
                // shows nothing instead of failing.
                if (value == null)
                    return string.Empty;
                else
                    return value.ToString();
            }

            public object ConvertBack(object value, System.Type targetType, object parameter,
            System.Globalization.CultureInfo culture)
            {
                // Text is parsed back only for DateTime and decimal targets, with DateTime.Parse
                // and decimal.Parse. Text that does not parse throws. Any other target receives
                // the string unchanged.
                if (targetType == typeof(DateTime))
                    return DateTime.Parse(value as string);
                else if (targetType == typeof(decimal))
                    return decimal.Parse(value as string);

                return value as string;
            }
        }
    }
}
