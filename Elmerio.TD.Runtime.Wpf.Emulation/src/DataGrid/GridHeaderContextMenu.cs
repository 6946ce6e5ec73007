/*
 * Builds the right-click menu for an ExtendedDataGrid's column headers. It offers a submenu to
 * show or hide columns, sort ascending or descending, grouping by the column, a group-panel toggle
 * and a checkable filtering switch. The caller must set HeaderCell before the sort or group items
 * are used, because those handlers read the column from it and its setter enables or disables the
 * sort items. FlagColumn columns are left out of both the submenu and the filtering switch.
 * ShowHideColumnCommand flips a column's visibility and then takes the column out and puts it back
 * at the same index.
 */
using System;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;

using Telerik.Windows.Data;
using System.ComponentModel;
using System.Windows;


using System.Windows.Media.Imaging;
using System.Windows.Media;
using Elmerio.TD.Common;
using Elmerio.TD.Runtime.i18n;
using GridViewColumn = Telerik.Windows.Controls.GridViewColumn;

namespace Elmerio.TD.Runtime.Wpf.Emulation.DataGrid
{
  public class GridHeaderContextMenu : ContextMenu
  {
    private ExtendedDataGrid grid;
    private GridViewHeaderCell headerCell;
    private MenuItem sortAscItem;
    private MenuItem sortDescItem;

    internal static GridHeaderContextMenu Create(ExtendedDataGrid dataGrid)
    {
      return new GridHeaderContextMenu(dataGrid);
    }

    private GridHeaderContextMenu(ExtendedDataGrid dataGrid)
    {
      grid = dataGrid;

      #region Define menu
      MenuItem columns = new MenuItem();
      columns.Header = Strings.GridViewContextColumns;
      // The submenu is built once from grid.Columns at construction, so its check marks start from
      // each column's IsVisible at that time.
      AddColumns(columns);

      sortAscItem = new MenuItem();
      sortAscItem.Header = Strings.GridViewContextSortAsc;
      sortAscItem.Click += new RoutedEventHandler(sortAscItem_Click);
      sortAscItem.Icon = new Image()
      {
        Source = GetImg("ctx_sort_asc.png"),
        Stretch = Stretch.Uniform,
        Width = 16,
        Height = 16
      };

      sortDescItem = new MenuItem();
      sortDescItem.Header = Strings.GridViewContextSortDesc;
      sortDescItem.Click += new RoutedEventHandler(sortDesc_Click);
      sortDescItem.Icon = new Image()
      {
        Source = GetImg("ctx_sort_desc.png"),
        Stretch = Stretch.Uniform,
        Width = 16,
        Height = 16
      };

      MenuItem groupByItem = new MenuItem();
      groupByItem.Header = Strings.GridViewContextGroupBy;
      groupByItem.Click += new RoutedEventHandler(groupByItem_Click);
      groupByItem.Icon = new Image()
      {
        Source = GetImg("group_by.png"),
        Stretch = Stretch.Uniform,
        Width = 16,
        Height = 16
      };

      MenuItem showGroupBoxItem = new MenuItem();
      showGroupBoxItem.Header = Strings.GridViewContextGroupByBox;
      showGroupBoxItem.Click += new RoutedEventHandler(showGroupBoxItem_Click);
      showGroupBoxItem.Icon = new Image()
      {
        Source = GetImg("group_by_box.png"),
        Stretch = Stretch.Uniform,
        Width = 16,
        Height = 16
      };

      MenuItem enableFiltering = new MenuItem();
      enableFiltering.Header = Strings.GridViewContextFilteringEnabled;
      // Starts unchecked whatever the columns' current IsFilterable values are.
      enableFiltering.IsChecked = false;
      enableFiltering.IsCheckable = true;
      enableFiltering.Click += new RoutedEventHandler(enableFiltering_Click);
      #endregion

      Items.Add(columns);
      Items.Add(new System.Windows.Controls.Separator());

      Items.Add(sortAscItem);
      Items.Add(sortDescItem);
      Items.Add(new System.Windows.Controls.Separator());
      Items.Add(groupByItem);
      Items.Add(showGroupBoxItem);
      Items.Add(new System.Windows.Controls.Separator());
      Items.Add(enableFiltering);

      // Opens at the mouse pointer instead of under the header element.
      this.Placement = PlacementMode.MousePoint;

      this.SnapsToDevicePixels = true;
    }

    void enableFiltering_Click(object sender, RoutedEventArgs e)
    {
      foreach (var item in grid.Columns)
      {
        // Every column follows the checkmark, so all columns end up with the same setting.
        if (!(item is FlagColumn)) item.IsFilterable = ((MenuItem)sender).IsChecked;
      }
    }

    private void AddColumns(MenuItem parent)
    {
      foreach (GridViewColumn col in grid.Columns)
      {
        // A header that is not a string gives a null menu header. StaysOpenOnClick lets several
        // columns be toggled in one opening.
        if (!(col is FlagColumn))
          parent.Items.Add(new MenuItem()
          {
            Header = col.Header as string,
            Command = new ShowHideColumnCommand(),
            CommandParameter = col,
            StaysOpenOnClick = true,
            IsCheckable = true,
            IsChecked = col.IsVisible
          });
      }
    }

    private BitmapImage GetImg(string name)
    {
      // Decoded at 16×16 to match the icon size. Setting UriSource between BeginInit and EndInit
      // loads the image from the datagrid/images folder of this assembly.
      BitmapImage retVal = new BitmapImage() { DecodePixelWidth = 16, DecodePixelHeight = 16 };
      retVal.BeginInit();
      retVal.UriSource = new Uri("pack://application:,,,/Elmerio.TD.Runtime.Wpf.Emulation;component/datagrid/images/" + name);
      retVal.EndInit();

      return retVal;
    }

    internal GridViewHeaderCell HeaderCell
    {
      get { return headerCell; }
      set
      {
        headerCell = value;
        // The setter dereferences value.Column, so HeaderCell cannot be set to null. The sort
        // items are enabled only for a sortable column.
        sortDescItem.IsEnabled = value.Column.IsSortable;
        sortAscItem.IsEnabled = value.Column.IsSortable;
      }
    }

    void groupByItem_Click(object sender, RoutedEventArgs e)
    {
      // Groups by the column's BindingPath, read through IDataGridColumn, and then hides the
      // column. Each click adds another descriptor.
      grid.GroupDescriptors.Add(new GroupDescriptor()
      {
        Member = (HeaderCell.Column as IDataGridColumn).BindingPath,
        DisplayContent = HeaderCell.Column.Header
      });

      HeaderCell.Column.IsVisible = false;
    }

    void sortDesc_Click(object sender, RoutedEventArgs e)
    {
      // Does nothing if the column is already descending. Otherwise all sort descriptors are
      // cleared first, so sorting covers one column at a time: sorting by A and then by B leaves
      // only B.
      if (headerCell.Column.SortingState != SortingState.Descending)
      {
        grid.SortDescriptors.Clear();
        grid.SortDescriptors.Add(new SortDescriptor()
        {
          Member = (HeaderCell.Column as IDataGridColumn).BindingPath,
          SortDirection = ListSortDirection.Descending
        });
      }
    }

    void sortAscItem_Click(object sender, RoutedEventArgs e)
    {
      // Mirrors sortDesc_Click for the ascending direction.
      if (headerCell.Column.SortingState != SortingState.Ascending)
      {
        grid.SortDescriptors.Clear();
        grid.SortDescriptors.Add(new SortDescriptor()
        {
          Member = (HeaderCell.Column as IDataGridColumn).BindingPath,
          SortDirection = ListSortDirection.Ascending
        });
      }
    }

    void showGroupBoxItem_Click(object sender, RoutedEventArgs e)
    {
      grid.ShowGroupPanel = !grid.ShowGroupPanel;
    }
  }

  /// <summary>
  /// ICommand for the column show/hide menu items.
  /// </summary>
  internal class ShowHideColumnCommand : ICommand
  {
    public bool CanExecute(object parameter)
    {
      return true;
    }

    public event EventHandler CanExecuteChanged;

    public void Execute(object parameter)
    {
      // Parameters that are not GridViewColumn are ignored.
      GridViewColumn col = parameter as GridViewColumn;
      if (col != null)
      {
        col.IsVisible = !col.IsVisible;
        var collection = col.DataControl.Columns;
        int index = collection.IndexOf(col);
        // Removing and reinserting at the same index raises remove and add notifications on the
        // grid's column collection while keeping the column order unchanged.
        collection.RemoveAt(index);
        collection.Insert(index, col);
      }
    }
  }
}
