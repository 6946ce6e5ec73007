/*
 * Displays image data in read-only grid cells that cannot be filtered, grouped or tab-stopped,
 * with an enlarged copy of the image as each cell's tooltip. Setting BindingPath builds two things
 * from the same path: a cell template whose Image is bound to it, and a cell style whose tooltip
 * comes from TooltipConverter. When a cell is created, a picture supplied by the owning
 * ExtendedDataGrid replaces the bound image, and the cell's Stretched property chooses how that
 * picture is scaled. The IDataGridColumn members either forward to the base grid column's
 * properties or ask the parent grid for values.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;
using Elmerio.TD.Common;
using System.Windows.Media.Imaging;
using System.Windows.Media;
using System.IO;
using System.Runtime.CompilerServices;

namespace Elmerio.TD.Runtime.Wpf.Emulation.DataGrid
{
	public class ImageColumn : GridViewDataColumn, IDataGridColumn
	{
		private string bindPath;
		private System.Drawing.Font font;

		private EventHandler OnChangeHandler;

		/// <summary>
		/// Creates the cell element.
		/// </summary>
		/// <param name="cell">The cell.</param>
		/// <param name="dataItem">The data item.</param>
		/// <returns></returns>
		public override FrameworkElement CreateCellElement(GridViewCell cell, object dataItem)
		{
			// The element comes from the CellTemplate that BindingPath builds, so its root is
			// expected to be an Image.
			Image element = base.CreateCellElement(cell, dataItem) as Image;

			ExtendedDataGrid exdg = this.Parent as ExtendedDataGrid;

			// Needs the column to belong to an ExtendedDataGrid. A non-null picture from the grid
			// takes the place of the bound image. A null one leaves the bound source as it is.
			ImageSource src = exdg.GetCellPicture(cell);

			if(src != null)
			{
				CellProperties cp=exdg.GetCellProperties(cell);

				element.Source = src;
				// When Stretched is true, Fill with Both directions scales the picture to the
				// cell's exact size, so its aspect ratio can change.
				if ((bool)cp[CellProperty.Stretched])
				{
					element.Stretch = System.Windows.Media.Stretch.Fill;
					element.StretchDirection = StretchDirection.Both;
				}
				else
				{
					// Otherwise Uniform with DownOnly keeps the aspect ratio and only shrinks a
					// large picture to fit. A picture smaller than the cell stays at its natural
					// size.
					element.Stretch = System.Windows.Media.Stretch.Uniform;
					element.StretchDirection = StretchDirection.DownOnly;
				}
			}

			// Stretch alignment and a padding of 1 are applied to every cell, whether or not the
			// grid supplied a picture.
			cell.HorizontalContentAlignment = HorizontalAlignment.Stretch;
			cell.Padding = new Thickness(1);
			return(element);
		}

		#region Constructor

		/// <summary>
		/// Initializes a new instance of the <see cref="ImageColumn"/> class.
		/// </summary>
		public ImageColumn()
		{
			this.TabStopMode = GridViewTabStop.Skip;
			this.IsGroupable = false;
			// Declares the column's data as raw bytes, which matches the byte[] input that
			// TooltipConverter decodes.
			this.DataType = typeof (Byte[]);

			this.IsReadOnly = true;
			this.IsFilterable = false;
			this.HeaderTextAlignment = TextAlignment.Center;
		}
		#endregion

		#region IDataGridColumn Members

		public bool ShowHeaderIcons
		{
			get;set;
		}


		public object GetCellValue(int rowIdx)
		{

			ExtendedDataGrid exdg = this.Parent as ExtendedDataGrid;

			return(exdg.GetCellValue(this, rowIdx));
		}

		public string ColumnId
		{
			get;set;
		}

		public VerticalAlignment VerticalAlignment
		{
			get;set;
		}


		public bool Visible
		{
			get { return IsVisible; }
			set { IsVisible = value; }
		}

		/// <summary>
		/// Synchronized locks the column instance, so subscribing and unsubscribing from several
		/// threads never overlap.
		/// </summary>
		public event EventHandler OnChange
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add {OnChangeHandler += value;}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove {OnChangeHandler -= value;}
		}

		public string BindingPath
		{
			get{return(bindPath);}
			set
			{
				bindPath = value;

				// Each assignment replaces both CellTemplate and CellStyle, so setting a new path
				// drops any template or style set earlier.
				FrameworkElementFactory factory = new FrameworkElementFactory(typeof(Image));
				Binding binding = new Binding(value);
				factory.SetBinding(Image.SourceProperty, binding);

				CellTemplate = new DataTemplate { VisualTree = factory };
				// Sealing makes the template read-only before the grid starts instantiating cells
				// from it.
				CellTemplate.Seal();

				// The tooltip gets its own Binding on the same path, and the converter turns the
				// bound bytes into a tooltip.
				Binding b=new Binding(value); 
				b.Converter = new TooltipConverter();

				Style s=new Style();
				s.Setters.Add(new Setter(FrameworkElement.ToolTipProperty,b));
				this.CellStyle=s;
			}
		}

		public string HeaderText
		{
			get{return(this.Header as string);}
			set{this.Header = value;}
		}

		public double ColumnWidth
		{
			// Returns only the numeric part of the GridViewLength, so the width's unit type is not
			// reported.
			get{return(Width.Value);}
			set{Width = new GridViewLength(value);}
		}

		/// <summary>
		/// Gets or sets the format.
		/// </summary>
		/// <value>The format.</value>
		public string Format
		{
			get;
			set;
		}

		public System.Drawing.Font Font
		{
			get
			{
				return (font); 
			}
			set
			{
				if(value != font)
				{ 
					font = value;
				}
			}
		}

		public FlowDirection FlowDirection
		{
			get;
			set;
		}
		#endregion

		#region IDataGridColumn Members

		TextAlignment IDataGridColumn.TextAlignment
		{
			get { return (base.TextAlignment); }
			set { base.TextAlignment = value; }
		}

		bool IDataGridColumn.IsFrozen
		{
			get { return(IsFrozen); }
		}

		object IDataGridColumn.ToolTip
		{
			get { return(ToolTip); }
			set { ToolTip = value; }
		}

		#endregion



		/// <summary>
		/// Converts in one direction only. Byte arrays become a ToolTip holding the decoded image,
		/// and every other value passes through unchanged.
		/// </summary>
		public class TooltipConverter : IValueConverter
		{
			public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
			{
        // Copy from an image control and put it into a stack panel for tooltips.
        if (value != null && value is byte[])
        {
          // The bytes must hold an image format that BitmapImage can decode. The stream is set
          // between BeginInit and EndInit so the bitmap is built from it.
          MemoryStream st = new MemoryStream((byte[])value);

          BitmapImage bi = new BitmapImage();
          bi.BeginInit();
          bi.StreamSource = st;
          bi.EndInit();

          System.Windows.Controls.ToolTip tt = new System.Windows.Controls.ToolTip();

          Image imgControl = new System.Windows.Controls.Image();
          imgControl.Source = bi;
          StackPanel sp = new StackPanel();
          sp.Children.Add(imgControl);
          tt.Content = sp;

          return tt;
        }

        // Null and non-byte values are returned as they are, so the tooltip shows them directly.
        return (value);
			}

			public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
			{
				// ConvertBack is never needed because the column is read-only.
				throw new NotSupportedException();
			}
		}


	}
}
