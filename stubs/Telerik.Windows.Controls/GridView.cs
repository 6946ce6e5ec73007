// Stand-in for the Telerik WPF grid (outside code no registry serves): called members only,
// written from the callers. Columns build their cell elements from their templates; the grid
// keeps its columns, items, selection and sort/group/filter descriptors.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using Telerik.Windows.Controls.GridView;
using Telerik.Windows.Data;

namespace Telerik.Windows.Data
{
    public enum FilterOperator { IsEqualTo, IsNotEqualTo, IsLessThan, IsLessThanOrEqualTo, IsGreaterThan, IsGreaterThanOrEqualTo }
    public enum FilterCompositionLogicalOperator { And, Or }

    public class SortDescriptor
    {
        public string Member { get; set; }
        public ListSortDirection SortDirection { get; set; }
    }

    public class GroupDescriptor
    {
        public string Member { get; set; }
        public object DisplayContent { get; set; }
    }

    public class FilterDescriptor
    {
        public FilterOperator Operator { get; set; }
        public object Value { get; set; }
    }

    /// <summary>Computes one value from the items of a column, through an expression over them.</summary>
    public abstract class AggregateFunction
    {
        public string Caption { get; set; }
        public string ResultFormatString { get; set; }

        /// <summary>The expression that computes the value from the expression of the items.</summary>
        public abstract System.Linq.Expressions.Expression CreateAggregateExpression(System.Linq.Expressions.Expression enumerableExpression);

        /// <summary>The value over the items.</summary>
        public object Calculate(IEnumerable items)
        {
            var parameter = System.Linq.Expressions.Expression.Parameter(typeof(IEnumerable), "items");
            var body = CreateAggregateExpression(parameter);
            var lambda = System.Linq.Expressions.Expression.Lambda<Func<IEnumerable, object>>(
                System.Linq.Expressions.Expression.Convert(body, typeof(object)), parameter);
            return lambda.Compile()(items);
        }
    }

    /// <summary>An aggregate made from a function over the typed items.</summary>
    public class AggregateFunction<TElement, TResult> : AggregateFunction
    {
        public System.Linq.Expressions.Expression<Func<IEnumerable<TElement>, TResult>> AggregationExpression { get; set; }

        public override System.Linq.Expressions.Expression CreateAggregateExpression(System.Linq.Expressions.Expression enumerableExpression)
        {
            var typed = System.Linq.Expressions.Expression.Call(typeof(System.Linq.Enumerable), "OfType", new[] { typeof(TElement) }, enumerableExpression);
            return System.Linq.Expressions.Expression.Invoke(AggregationExpression, typed);
        }
    }

    public class AggregateFunctionCollection : Collection<AggregateFunction> { }

    /// <summary>A function over the values of one member of the items, nulls left out; null when no value is left.</summary>
    public abstract class EnumerableSelectorAggregateFunction : AggregateFunction
    {
        /// <summary>The member the values are read from; the grid sets it to the column's member when empty.</summary>
        public string SourceField { get; set; }

        protected abstract object Aggregate(IEnumerable<decimal> values);

        public override System.Linq.Expressions.Expression CreateAggregateExpression(System.Linq.Expressions.Expression enumerableExpression)
        {
            return System.Linq.Expressions.Expression.Call(System.Linq.Expressions.Expression.Constant(this),
                typeof(EnumerableSelectorAggregateFunction).GetMethod("Over", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic),
                enumerableExpression);
        }

        private object Over(IEnumerable items)
        {
            var values = new List<decimal>();
            foreach (object item in items)
            {
                object value = item is System.Data.DataRowView ? ((System.Data.DataRowView)item)[SourceField]
                    : TypeDescriptor.GetProperties(item)[SourceField]?.GetValue(item);
                if (value != null && value != DBNull.Value)
                    values.Add(Convert.ToDecimal(value));
            }
            return values.Count == 0 ? null : Aggregate(values);
        }
    }

    public class SumFunction : EnumerableSelectorAggregateFunction
    {
        protected override object Aggregate(IEnumerable<decimal> values) { return System.Linq.Enumerable.Sum(values); }
    }

    public class AverageFunction : EnumerableSelectorAggregateFunction
    {
        protected override object Aggregate(IEnumerable<decimal> values) { return System.Linq.Enumerable.Average(values); }
    }

    public class MinFunction : EnumerableSelectorAggregateFunction
    {
        protected override object Aggregate(IEnumerable<decimal> values) { return System.Linq.Enumerable.Min(values); }
    }

    public class MaxFunction : EnumerableSelectorAggregateFunction
    {
        protected override object Aggregate(IEnumerable<decimal> values) { return System.Linq.Enumerable.Max(values); }
    }
}

namespace Telerik.Windows.Controls
{
    public enum SortingState { None, Ascending, Descending }

    [Flags]
    public enum GridViewEditTriggers { None = 0, CellClick = 1, CurrentCellClick = 2, F2 = 4, TextInput = 8, Default = CurrentCellClick | F2 | TextInput }

    public enum GridViewLengthUnitType { Auto, Pixel, Star }

    public struct GridViewLength
    {
        public GridViewLength(double value) : this(value, GridViewLengthUnitType.Pixel) { }
        public GridViewLength(double value, GridViewLengthUnitType unit) { Value = value; UnitType = unit; }
        public double Value { get; private set; }
        public GridViewLengthUnitType UnitType { get; private set; }
        public static GridViewLength Auto { get { return new GridViewLength(1, GridViewLengthUnitType.Auto); } }
    }

    public class GridViewColumnCollection : ObservableCollection<GridViewColumn> { }

    /// <summary>A grid column: header, width, visibility and how its cells are made.</summary>
    public class GridViewColumn : FrameworkContentElement
    {
        public GridViewColumn()
        {
            IsVisible = true;
            IsSortable = true;
            IsFilterable = true;
            Width = GridViewLength.Auto;
            TabStopMode = GridViewTabStop.Cell | GridViewTabStop.CellContent;
            AggregateFunctions = new AggregateFunctionCollection();
        }

        public object Header { get; set; }
        public bool IsVisible { get; set; }
        public virtual bool IsReadOnly { get; set; }
        public bool IsSortable { get; set; }
        public bool IsFilterable { get; set; }
        public bool IsGroupable { get; set; } = true;
        public bool IsResizable { get; set; } = true;
        public bool IsCustomSortingEnabled { get; set; }
        public string FilterMemberPath { get; set; }
        public Type FilterMemberType { get; set; }
        /// <summary>
        /// DisplayIndex is only what callers set, 0 by default, and is not kept in step with the
        /// column order as Telerik does. So with FrozenColumnCount above 0, every column left at 0
        /// counts as frozen.
        /// </summary>
        public bool IsFrozen { get { return DataControl != null && DisplayIndex < DataControl.FrozenColumnCount; } }
        public SortingState SortingState { get; set; }
        public GridViewLength Width { get; set; }
        /// <summary>
        /// This is the nominal width, not a rendered one: an Auto width gives 1 here, where Telerik
        /// reports the width that was laid out.
        /// </summary>
        public double ActualWidth { get { return Width.Value; } }
        public int DisplayIndex { get; set; }
        public TextAlignment TextAlignment { get; set; }
        public TextAlignment HeaderTextAlignment { get; set; }
        public System.Windows.Media.Brush Background { get; set; }
        public Style CellStyle { get; set; }
        public Style FooterCellStyle { get; set; }
        public DataTemplate CellTemplate { get; set; }
        public DataTemplate CellEditTemplate { get; set; }
        /// <summary>
        /// EditTriggers and TabStopMode are only stored, and nothing here starts editing or moves
        /// focus on input.
        /// </summary>
        public GridViewEditTriggers EditTriggers { get; set; }
        public GridViewTabStop TabStopMode { get; set; }
        public AggregateFunctionCollection AggregateFunctions { get; private set; }
        public IColumnFilterDescriptor ColumnFilterDescriptor { get { return filter ?? (filter = new ColumnFilterDescriptor(this)); } }
        private IColumnFilterDescriptor filter;

        /// <summary>The grid the column is in.</summary>
        public GridViewDataControl DataControl { get; internal set; }
        public new DependencyObject Parent { get { return DataControl; } }

        /// <summary>The element shown in a cell: the cell template applied to the item.</summary>
        public virtual FrameworkElement CreateCellElement(GridViewCell cell, object dataItem)
        {
            // With no CellTemplate the cell gets no element, unlike Telerik, which shows the
            // DataMemberBinding value as text, so a data column here needs a template to show
            // anything.
            return Build(CellTemplate, dataItem);
        }

        /// <summary>The element a cell is edited in: the edit template applied to the item.</summary>
        public virtual FrameworkElement CreateCellEditElement(GridViewCell cell, object dataItem)
        {
            return Build(CellEditTemplate, dataItem);
        }

        private static FrameworkElement Build(DataTemplate template, object dataItem)
        {
            if (template == null)
                return null;
            var element = template.LoadContent() as FrameworkElement;
            if (element != null)
                element.DataContext = dataItem;
            return element;
        }
    }

    /// <summary>A column whose cells show one member of the item through a binding.</summary>
    public class GridViewBoundColumnBase : GridViewColumn
    {
        public Binding DataMemberBinding { get; set; }
        public string DataFormatString { get; set; }
        public Type DataType { get; set; }
        public DependencyProperty BindingTarget { get; set; }
    }

    public class GridViewDataColumn : GridViewBoundColumnBase { }

    public class GridViewHyperlinkColumn : GridViewDataColumn { }

    public class DataControl : Control
    {
        public virtual void Rebind()
        {
            var view = CollectionViewSource.GetDefaultView(ItemsSource);
            if (view != null)
                view.Refresh();
        }

        /// <summary>
        /// This is a plain property, not a dependency property as in Telerik, so it cannot be the
        /// target of a XAML binding, and Items is not filled from it.
        /// </summary>
        public object ItemsSource { get; set; }
    }

    public class RadGridView : GridViewDataControl { }
}

namespace Telerik.Windows.Controls.GridView
{
    public enum GridLinesVisibility { None, Horizontal, Vertical, Both }

    [Flags]
    public enum GridViewTabStop { None = 0, Skip = None, Cell = 1, CellContent = 2, CellInEditMode = 4, USE_CELL_FOR_REGULAR_NAVIGATION = 8, Stop = Cell | CellContent }

    public interface IColumnFilterDescriptor
    {
        GridViewColumn Column { get; }
        FieldFilterDescriptor FieldFilter { get; }
        /// <summary>Holds back refiltering until ResumeNotifications.</summary>
        void SuspendNotifications();
        void ResumeNotifications();
    }

    public class FieldFilterDescriptor
    {
        public FilterDescriptor Filter1 { get; } = new FilterDescriptor();
        public FilterDescriptor Filter2 { get; } = new FilterDescriptor();
        public FilterCompositionLogicalOperator LogicalOperator { get; set; }
    }

    internal class ColumnFilterDescriptor : IColumnFilterDescriptor
    {
        public ColumnFilterDescriptor(GridViewColumn column) { Column = column; }
        public GridViewColumn Column { get; private set; }
        public FieldFilterDescriptor FieldFilter { get; } = new FieldFilterDescriptor();
        private int suspended;
        public void SuspendNotifications() { suspended++; }
        public void ResumeNotifications()
        {
            // Only the outermost resume rebinds, and Rebind just refreshes the default view. The
            // FieldFilter values are never applied to the items, unlike Telerik's column filters.
            if (suspended > 0 && --suspended == 0 && Column.DataControl != null)
                Column.DataControl.Rebind();
        }
    }

    public class GridViewCellBase : ContentControl
    {
        public GridViewColumn Column { get; set; }
        public GridViewBoundColumnBase DataColumn { get { return Column as GridViewBoundColumnBase; } }
    }

    public class GridViewHeaderCell : GridViewCellBase { }

    public class GridViewColumnHeader : GridViewHeaderCell { }

    /// <summary>The cell under a column that shows its aggregate results.</summary>
    public class GridViewFooterCell : GridViewCellBase { }

    /// <summary>A data cell: shows its column's cell element, or the edit element while edited.</summary>
    public class GridViewCell : GridViewCellBase
    {
        public GridViewRow ParentRow { get; set; }
        public object Value { get; set; }
        public bool IsCurrent { get; set; }
        public bool IsInEditMode { get; set; }

        public void BeginEdit()
        {
            // With no CellEditTemplate, the cell shows no editor here, where Telerik builds one
            // bound through DataMemberBinding.
            Content = Column.CreateCellEditElement(this, ParentRow == null ? null : ParentRow.Item);
            IsInEditMode = true;
        }

        public void CommitEdit()
        {
            Content = Column.CreateCellElement(this, ParentRow == null ? null : ParentRow.Item);
            IsInEditMode = false;
        }

        public FrameworkElement GetEditingElement()
        {
            return IsInEditMode ? Content as FrameworkElement : null;
        }
    }

    public class GridViewRowItem : Control
    {
        public object Item { get; set; }
        public GridViewDataControl GridViewDataControl { get; set; }
    }

    public class GridViewRow : GridViewRowItem
    {
        public bool IsSelected { get; set; }
    }

    public class GridViewCellValidatingEventArgs : EventArgs
    {
        public GridViewCellValidatingEventArgs() { }

        public GridViewCellValidatingEventArgs(GridViewCell cell, GridViewRowItem row, FrameworkElement editor, object oldValue, object newValue)
        {
            Cell = cell;
            Row = row;
            EditingElement = editor;
            OldValue = oldValue;
            NewValue = newValue;
        }

        public FrameworkElement EditingElement { get; set; }
        public GridViewCell Cell { get; set; }
        public GridViewRowItem Row { get; set; }
        public bool IsValid { get; set; } = true;
        public string ErrorMessage { get; set; }
        public object NewValue { get; set; }
        public object OldValue { get; set; }
    }

    /// <summary>The grid: columns, items with selection, sorting, grouping and the current cell.</summary>
    public class GridViewDataControl : DataControl
    {
        public GridViewDataControl()
        {
            Columns = new GridViewColumnCollection();
            Columns.CollectionChanged += (s, e) =>
            {
                if (e.NewItems != null)
                    foreach (GridViewColumn c in e.NewItems)
                        c.DataControl = this;
            };
            Items = new ObservableCollection<object>();
            SelectedItems = new ObservableCollection<object>();
            SortDescriptors = new ObservableCollection<SortDescriptor>();
            GroupDescriptors = new ObservableCollection<GroupDescriptor>();
        }

        public GridViewColumnCollection Columns { get; private set; }
        public ObservableCollection<object> Items { get; private set; }
        public ObservableCollection<object> SelectedItems { get; private set; }
        /// <summary>
        /// Sort and group descriptors are only stored: unlike in Telerik, adding one neither sorts
        /// nor groups the items.
        /// </summary>
        public ObservableCollection<SortDescriptor> SortDescriptors { get; private set; }
        public ObservableCollection<GroupDescriptor> GroupDescriptors { get; private set; }
        public GridViewColumn CurrentColumn { get; set; }
        public GridViewCell CurrentCell { get; set; }
        public object CurrentItem { get; set; }
        /// <summary>
        /// SelectedItem and SelectedItems are not kept in step with each other here, as they are in
        /// Telerik.
        /// </summary>
        public object SelectedItem { get; set; }
        public int FrozenColumnCount { get; set; }
        public bool ShowGroupPanel { get; set; }
        public bool ShowColumnHeaders { get; set; } = true;
        public bool ShowColumnFooters { get; set; }
        public bool CanUserReorderColumns { get; set; } = true;
        public bool CanUserResizeColumns { get; set; } = true;
        public bool CanUserResizeRows { get; set; }
        public double RowHeight { get; set; }
        public bool IsReadOnly { get; set; }
        public GridLinesVisibility GridLinesVisibility { get; set; } = GridLinesVisibility.Both;
        public SelectionMode SelectionMode { get; set; } = SelectionMode.Single;

        /// <summary>The values of the aggregate functions of every column, over the items.</summary>
        public Dictionary<AggregateFunction, object> AggregateResults { get; } = new Dictionary<AggregateFunction, object>();

        /// <summary>Computes the aggregate functions of the columns again.</summary>
        public void CalculateAggregates()
        {
            AggregateResults.Clear();
            var items = ItemsSource as IEnumerable ?? Items;
            foreach (var column in Columns)
                foreach (var function in column.AggregateFunctions)
                {
                    var selector = function as EnumerableSelectorAggregateFunction;
                    var bound = column as GridViewBoundColumnBase;
                    if (selector != null && string.IsNullOrEmpty(selector.SourceField) && bound != null && bound.DataMemberBinding != null)
                        selector.SourceField = bound.DataMemberBinding.Path.Path;
                    AggregateResults[function] = function.Calculate(items);
                }
        }

        public event EventHandler<GridViewCellValidatingEventArgs> CellValidating;

        /// <summary>Ends the edit of the current cell, after validation lets it; false when refused.</summary>
        public virtual bool CommitEdit()
        {
            var cell = CurrentCell;
            if (cell == null || !cell.IsInEditMode)
                return true;
            // Only Cell and Row are set, so EditingElement, OldValue and NewValue stay null here,
            // whereas Telerik fills them from the editor.
            var args = new GridViewCellValidatingEventArgs { Cell = cell, Row = cell.ParentRow };
            if (CellValidating != null)
                CellValidating(this, args);
            if (!args.IsValid)
                return false;
            cell.CommitEdit();
            return true;
        }

        public virtual bool BeginEdit()
        {
            if (CurrentCell == null || IsReadOnly || CurrentCell.Column.IsReadOnly)
                return false;
            CurrentCell.BeginEdit();
            return true;
        }
    }
}
