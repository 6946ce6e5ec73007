/*
 * Defines a grid column whose cells display as text and are edited in a PopupEditor opened over
 * the cell. Setting BindingPath builds everything the column needs: the display binding, a
 * TextBlock cell template, a PopupEditor edit template, and a separate two-way editor binding that
 * CreateCellEditElement later hands to each editor. CreateCellElement styles each TextBlock from
 * the parent ExtendedDataGrid's per-cell properties and from the column's font, wrap, alignment
 * and direction settings. When the popup closes with changed text, the editor calls DoOnChange,
 * which runs the grid's validation handler and then raises OnChange. BindingPath has to be set
 * before cells are built, because the editor binding is created only there.
 */
using System;
using System.Drawing;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Media;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;
using Elmerio.TD.Common;
using System.Windows.Controls.Primitives;
using Color = System.Drawing.Color;
using Brushes = System.Windows.Media.Brushes;

namespace Elmerio.TD.Runtime.Wpf.Emulation.DataGrid
{
    public class PopupEditColumn : GridViewBoundColumnBase, IDataGridTextColumn
    {
        private string bindPath;
        private Font font;
        private EventHandler finishEditing;
        /// <summary>
        /// Built in the BindingPath setter and attached to each new PopupEditor's text box by
        /// CreateCellEditElement.
        /// </summary>
        private Binding editorBinding;

        public PopupEditColumn()
        {
            IsFilterable = false;
            IsCustomSortingEnabled = true;
            // Editing starts from a click on the current cell.
            EditTriggers = GridViewEditTriggers.CurrentCellClick;
            this.HeaderTextAlignment = TextAlignment.Center;
        }

        public override FrameworkElement CreateCellElement( GridViewCell cell, object dataItem )
        {
            // The casts assume that the cell template produced a TextBlock and that the parent is
            // an ExtendedDataGrid; otherwise the member access that follows throws
            // NullReferenceException.
            TextBlock tb = base.CreateCellElement( cell, dataItem ) as TextBlock;
            ExtendedDataGrid grid = this.Parent as ExtendedDataGrid;
            CellProperties cp = grid.GetCellProperties( cell );
            // The foreground is chosen in three steps. An explicit per-cell color wins:
            // Transparent stays transparent, and any other color is copied as RGB, so its alpha is
            // dropped and the brush is opaque. Failing that, a read-only column on a grid with no
            // locally set Foreground gets a fixed RGB brush. Otherwise the cell takes the grid's
            // Foreground.
            Color color = (Color)cp[CellProperty.ForeColor];

            if (color != Color.Empty)
            {
                if (color == Color.Transparent)
                    tb.Foreground = Brushes.Transparent;
                else
                    tb.Foreground = new SolidColorBrush( System.Windows.Media.Color.FromRgb( color.R, color.G, color.B ) );
            }
            else if (this.IsReadOnly && grid.ReadLocalValue( Control.ForegroundProperty ) == DependencyProperty.UnsetValue)
            {
                tb.Foreground = new SolidColorBrush( System.Windows.Media.Color.FromRgb( 0, 107, 245 ) );
            }
            else tb.Foreground = grid.Foreground;

            // The back color is applied only when one is set, and it goes on the cell rather than
            // the TextBlock so that it fills the whole cell.
            color = (Color)cp[CellProperty.BackColor];
            if (color != Color.Empty)
                cell.Background = new SolidColorBrush( System.Windows.Media.Color.FromRgb( color.R, color.G, color.B ) );

            if (this.font != null)
                Utils.SetFont( tb, this.font );

            // When WordWrap is false, the TextBlock keeps whatever wrapping the base element gave
            // it.
            if (this.WordWrap)
                tb.TextWrapping = System.Windows.TextWrapping.Wrap;

            tb.TextAlignment = this.TextAlignment;
            // BlockLineHeight stacks lines at the TextBlock's LineHeight instead of at the tallest
            // glyph of each line.
            tb.LineStackingStrategy = LineStackingStrategy.BlockLineHeight;
            tb.FlowDirection = this.FlowDirection;

            // Stretch gives the TextBlock the full cell width, so its TextAlignment has room to
            // place the text.
            cell.HorizontalContentAlignment = HorizontalAlignment.Stretch;
            return tb;
        }

        public override FrameworkElement CreateCellEditElement( GridViewCell cell, object dataItem )
        {
            // The edit template built in BindingPath makes the base method return a PopupEditor.
            PopupEditor editor = base.CreateCellEditElement( cell, dataItem ) as PopupEditor;
            // The order matters. Cell is set before IsOpen because the editor's open, close and
            // focus handlers all read it. Width and binding come before opening, so the popup
            // opens at cell width showing the bound text, which the Opened handler records as the
            // starting value.
            editor.Cell = cell;
            editor.SetEditorWidth( cell.ActualWidth );
            editor.SetEditorBinding( this.editorBinding );
            editor.MaxLength = this.MaxLength;
            editor.PlacementTarget = cell;
            editor.IsOpen = true;
            // The focus request is queued on the Dispatcher, so it runs after the popup has been
            // shown.
            editor.SetFocusToEditor();
            editor.FlowDirection = this.FlowDirection;

            return editor;
        }

        /// <summary>
        /// Called by PopupEditor when its popup closes with text that differs from the text it had
        /// at opening.
        /// </summary>
        internal void DoOnChange( GridViewCell cell, string oldValue, string newValue )
        {
            ExtendedDataGrid Grid = this.Parent as ExtendedDataGrid;

            // Calls the grid's validation handler directly with a validating event built from the
            // cell, its row and the old and new text. It then notifies OnChange subscribers,
            // passing null event args.
            Grid.ExtendedDataGrid_CellValidating( this, new GridViewCellValidatingEventArgs( cell, cell.ParentRow, null, oldValue, newValue ) );

            if (this.finishEditing != null)
                this.finishEditing( this, null );
        }

        public bool Visible
        {
            get
            {
                return base.IsVisible;
            }
            set
            {
                base.IsVisible = value;
            }
        }

        public object GetCellValue( int rowIdx )
        {
            return ( this.Parent as ExtendedDataGrid ).GetCellValue( this, rowIdx );
        }

        public event EventHandler OnChange
        {
            add
            {
                finishEditing += value;
            }
            remove
            {
                finishEditing -= value;
            }
        }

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
                TextValueConverter converter;
                Binding b;
                FrameworkElementFactory tbElementFactory;
                FrameworkElementFactory popupElementFactory;
                DataTemplate cellTemplate;

                // The display binding converts through TextValueConverter, and the same binding
                // object feeds both DataMemberBinding and the TextBlock in the cell template.
                converter = new TextValueConverter( this, false );
                b = new Binding( value );
                b.Converter = converter;
                this.DataMemberBinding = b;
                bindPath = value;
                tbElementFactory = new FrameworkElementFactory( typeof( TextBlock ) );
                tbElementFactory.SetBinding( TextBlock.TextProperty, b );
                popupElementFactory = new FrameworkElementFactory( typeof( PopupEditor ) );

                cellTemplate = new DataTemplate();
                cellTemplate.VisualTree = tbElementFactory;
                this.CellTemplate = cellTemplate;
                // A sealed template can't be changed, so each later BindingPath set builds new
                // templates instead of editing these.
                this.CellTemplate.Seal();

                cellTemplate = new DataTemplate();
                cellTemplate.VisualTree = popupElementFactory;
                this.CellEditTemplate = cellTemplate;
                this.CellEditTemplate.Seal();

                // This binding is kept apart from the display binding. It is two-way, pushes text
                // to the source on every keystroke, and uses its own converter marked
                // ForPopupEdit.
                this.editorBinding = new Binding( value );

                this.editorBinding.Mode = BindingMode.TwoWay;
                this.editorBinding.UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged;
                converter = new TextValueConverter( this, false );
                converter.ForPopupEdit = true;
                this.editorBinding.Converter = converter;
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
                return this.Width.Value;
            }
            set
            {
                Width = new GridViewLength( value );
            }
        }

        public string Format { get; set; }

        public Font Font
        {
            get
            {
                return font;
            }
            set
            {
                if (value != font)
                {
                    font = value;
                    ( this.Parent as ExtendedDataGrid )?.Rebind();
                }
            }
        }

        public FlowDirection FlowDirection { get; set; }

        /// <summary>
        /// Read only when a cell element is built, so a change affects cells built afterwards.
        /// </summary>
        public bool WordWrap { get; set; }

        public TextFormat TextFormat { get; set; }

        /// <summary>
        /// Copied to each editor as it is created, so a change applies only to editors opened
        /// later.
        /// </summary>
        public int MaxLength { get; set; }

        public override bool IsReadOnly
        {
            get
            {
                return base.IsReadOnly;
            }
            set
            {
                // Keeps Tab navigation in step with editability: read-only clears the
                // CellInEditMode tab-stop flag and editable sets it, leaving the other flags as
                // they were.
                base.IsReadOnly = value;
                if (value)
                    TabStopMode &= ~GridViewTabStop.CellInEditMode;
                else
                    TabStopMode |= GridViewTabStop.CellInEditMode;
            }
        }

        TextAlignment IDataGridColumn.TextAlignment
        {
            get
            {
                return this.TextAlignment;
            }
            set
            {
                this.TextAlignment = value;
            }
        }

        bool IDataGridColumn.IsFrozen
        {
            get { return this.IsFrozen; }
        }

        object IDataGridColumn.ToolTip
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
    }
}
