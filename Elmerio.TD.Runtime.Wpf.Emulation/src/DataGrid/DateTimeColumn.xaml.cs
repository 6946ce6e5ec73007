/*
 * Specializes TextColumn for date values. Setting BindingPath stores the path, builds an edit
 * template whose RadDatePicker has SelectedDate bound two-way to that path, and names SelectedDate
 * as the binding target. Each edit picker the grid creates gets font size 11 and OnChanged as its
 * SelectionChanged handler. Custom sorting is switched on in the constructor.
 */
using System;
using System.Windows;
using System.Windows.Data;
using System.Windows.Controls;
using System.Windows.Media.Animation;

namespace Elmerio.TD.Runtime.Wpf.Emulation.DataGrid
{
  using Telerik.Windows;
  using Telerik.Windows.Controls;
  using Telerik.Windows.Controls.GridView;
  using Common;

  public class DateTimeColumn : TextColumn
  {
    public DateTimeColumn()
    {
      IsCustomSortingEnabled = true;
    }

    public override FrameworkElement CreateCellEditElement(GridViewCell cell, object dataItem)
    {
        var response = base.CreateCellEditElement(cell, dataItem) as RadDatePicker;

        response.FontSize = 11;

        response.SelectionChanged += OnChanged;

      return response;
    }

    public bool ShowHeaderIcons { get; set; }

    internal void OnChanged(object source, System.Windows.Controls.SelectionChangedEventArgs args)
    {
      // Only a selection change that removed an earlier value raises OnChange; a change with
      // nothing in RemovedItems is ignored.
      if (OnChange != null && args.RemovedItems.Count > 0)
        OnChange(source, args);
    }

    /// <summary>
    /// Declared with new, this event hides TextColumn.OnChange, so OnChanged raises only the
    /// handlers added through a DateTimeColumn reference.
    /// </summary>
    public new event EventHandler OnChange;

    public override string BindingPath
    {
      get { return bindPath; }
      set
      {
        #region fill developer code
        bindPath = value;
        FrameworkElementFactory f = new FrameworkElementFactory(typeof(RadDatePicker));

        Binding bind = new Binding(value);
        bind.Mode = BindingMode.TwoWay;

        f.SetBinding(RadDatePicker.SelectedDateProperty, bind);
        
        DataMemberBinding = bind;

        BindingTarget = Telerik.Windows.Controls.RadDatePicker.SelectedDateProperty;

        DataTemplate dataTemplate = new DataTemplate();
        dataTemplate.VisualTree = f;
        this.CellEditTemplate = dataTemplate;
        this.CellEditTemplate.Seal();
        #endregion
      }
    }
  }
}
