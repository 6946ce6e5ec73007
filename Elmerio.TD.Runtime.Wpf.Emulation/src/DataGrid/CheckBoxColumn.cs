/*
 * Grid column that shows a bound value as a check box and reports user clicks. Setting BindingPath
 * builds a sealed cell template whose GridCheckBox binds IsChecked through CheckBoxValueConverter.
 * CreateCellElement then styles each check box from the parent grid's cell properties and routes
 * its Checked and Unchecked events to ValueChanged. ValueChanged acts only on click-driven
 * changes: it makes the clicked row the sole selection, writes the value into the cell and raises
 * OnChange. The column's Parent is assumed to be an ExtendedDataGrid throughout.
 */
using System;
using System.Windows;
using System.Windows.Data;
using System.Windows.Controls;
using System.Windows.Media;
using Telerik.Windows;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;
using Col = Elmerio.TD.Common;

namespace Elmerio.TD.Runtime.Wpf.Emulation.DataGrid {
	public class CheckBoxColumn : GridViewDataColumn, Elmerio.TD.Common.IDataGridColumn {
		private string bindPath;
		private System.Drawing.Font font;
		private EventHandler bd;
		public CheckBoxColumn() {
			IsFilterable = false;
			HeaderTextAlignment = System.Windows.TextAlignment.Center;
			}

		/// <summary>
		/// Relies on the template from BindingPath, so the base element is taken to be a
		/// GridCheckBox; the as-cast gives null otherwise. Styling is read per cell, so each cell
		/// can differ.
		/// </summary>
		public override FrameworkElement CreateCellElement(Telerik.Windows.Controls.GridView.GridViewCell cell, object dataItem) {
			GridCheckBox element = base.CreateCellElement(cell, dataItem) as GridCheckBox;
			ExtendedDataGrid grd = Parent as ExtendedDataGrid;
			Elmerio.TD.Common.CellProperties cellProps = grd.GetCellProperties(cell);
			element.Focusable = true;
			var color = (System.Drawing.Color)cellProps[Col.CellProperty.Color];
			// Color.Empty means no color was set; FromRgb drops alpha, so a half-transparent ARGB
			// 128,255,0,0 is painted as opaque red.
			if (color != System.Drawing.Color.Empty) {
				element.Foreground = new SolidColorBrush(System.Windows.Media.Color.FromRgb(color.R, color.G, color.B));
			}
			color = (System.Drawing.Color)cellProps[Col.CellProperty.BackColor];
			if (color != System.Drawing.Color.Empty) {
				((System.Windows.Controls.Control)cell).Background = new SolidColorBrush(System.Windows.Media.Color.FromRgb(color.R, color.G, color.B));
			}
			// Only a non-empty string tooltip is copied to the check box; other tooltip objects
			// are not.
			if (!String.IsNullOrEmpty(ToolTip as String)) {
				element.ToolTip = this.ToolTip;
			}

			// Justify and any other alignment fall through to Left.
			switch (TextAlignment) {
				case System.Windows.TextAlignment.Center:
					((System.Windows.Controls.Control)cell).HorizontalContentAlignment = System.Windows.HorizontalAlignment.Center;
					break;
				case System.Windows.TextAlignment.Right:
					((System.Windows.Controls.Control)cell).HorizontalContentAlignment = System.Windows.HorizontalAlignment.Right;
					break;
				default:
					((System.Windows.Controls.Control)cell).HorizontalContentAlignment = System.Windows.HorizontalAlignment.Left;
					break;
			}

			// Stored so ValueChanged, which only receives the check box, can reach its cell.
			element.GridCell = cell; 
			element.Unchecked += new RoutedEventHandler(this.ValueChanged);
			element.Checked += new RoutedEventHandler(this.ValueChanged);
			element.IsEnabled = !this.IsReadOnly;
			element.FlowDirection = FlowDirection;
			return element;
		}
		private void ValueChanged(object sender, RoutedEventArgs e) {
			GridCheckBox emulationCheckBox = sender as GridCheckBox;
			// Binding-driven updates also raise Checked and Unchecked; only click-initiated ones
			// write back or raise OnChange.
			if (emulationCheckBox.ClickInitiatedChange) {
				GridViewCell cell = emulationCheckBox.GridCell;
				((ExtendedDataGrid)Parent).SelectedItems.Clear();
				cell.ParentRow.IsSelected = true;
				cell.IsCurrent = true;
				// The template is two-state, so a click leaves IsChecked true or false rather than
				// null.
				cell.Value = emulationCheckBox.IsChecked.Value;
				// If no handler is subscribed to OnChange, bd is null and no call is made.
				if (this.bd != null) this.bd(sender, e);
			}
		}

		public String CheckedValue { get; set; }
		public String UncheckedValue { get; set; }

		public override bool IsReadOnly {
			get { return base.IsReadOnly; }
			set {
				bool old = base.IsReadOnly;
				base.IsReadOnly = value;
				// The grid is rebound only on an actual change, because cells copy IsEnabled from
				// IsReadOnly only when they are created.
				if (old != value) {
					((ExtendedDataGrid)this.Parent).Rebind();
				}

			}
		}

		public object GetCellValue(int rowIdx) {
			return ((ExtendedDataGrid)Parent).GetCellValue(this, rowIdx);
		}

		/// <summary>
		/// Handlers are kept in bd and invoked only from ValueChanged.
		/// </summary>
		public event EventHandler OnChange {
			add { bd += value; }
			remove { bd -= value; }
		}
		public string ColumnId { get; set; }
		public System.Windows.VerticalAlignment VerticalAlignment { get; set; }
		public bool Visible { get { return IsVisible; } set { IsVisible = value; } }

		public string BindingPath {
			get { return bindPath; }
			set {
				bindPath = value;
				/**************************************************************
				 * 
				 * Per the Telerik documentation:
				 * 
				 * http://www.telerik.com/help/wpf/gridview-appearance-cells.html#controlling-cell-content
				 * 
				 * You can control the content displayed in columns with templates. 
				 * GridView offers two types of templates:
				 * 
				 *   1) Cell templates controls the content of grid view columns header and body cells
				 * 	 2) Cell edit templates controls the content of grid view columns body cells when they are in edit mode
				 * 
				 * For this cell type we're generating a cell template only.
				 * 
				 ***************************************************************/
				FrameworkElementFactory template = new FrameworkElementFactory(typeof(GridCheckBox));
				// This one Binding object serves as both the template's IsChecked binding and
				// DataMemberBinding, so both use the converter set below.
				Binding b = new Binding(value);
				template.SetBinding(CheckBox.IsCheckedProperty, b);
				// Two-state only, so a click toggles between checked and unchecked.
				template.SetValue(CheckBox.IsThreeStateProperty, false);
				b.Converter = new CheckBoxValueConverter(this);
				var dataTemplate = new DataTemplate();
				dataTemplate.VisualTree = template;
				this.CellTemplate = dataTemplate;
				// Sealing makes the template read-only; each BindingPath assignment builds a new
				// template instead of editing the old one.
				this.CellTemplate.Seal();
				DataMemberBinding = b;
				BindingTarget = CheckBox.IsCheckedProperty;
			}
		}
		public string HeaderText {
			get { return this.Header as string; }
			set { this.Header = value; }
		}
		public double ColumnWidth {
			get { return this.Width.Value; }
			set { this.Width = new GridViewLength(value); }
		}
		public String Format { get; set; }

		public System.Drawing.Font Font {
			get { return font; }
			set {
				// The font is only stored; this column does not apply it to its cells.
				if (value != this.font) {
					font = value;
				}
			}
		}

		public System.Windows.FlowDirection FlowDirection { get; set; }

		System.Windows.TextAlignment Col.IDataGridColumn.TextAlignment {
			get {
				return TextAlignment;
			}
			set {
				TextAlignment = value;
			}
		}

		bool Elmerio.TD.Common.IDataGridColumn.IsFrozen {
			get {
				return IsFrozen;
			}
		}

		object Elmerio.TD.Common.IDataGridColumn.ToolTip {
			get {
				return ToolTip;
			}
			set {
				ToolTip = value;
			}
		}


	}
}
