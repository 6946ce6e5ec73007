/*
 * Provides a bound grid column that shows text in a TextBlock wrapped in a Label and edits it in a
 * TextBox. Setting BindingPath builds both templates, the display binding going through a
 * TextValueConverter built with false and the edit binding through one built with true. Cell
 * creation styles the elements from the parent ExtendedDataGrid's per-cell colours and picture and
 * from the column's font, wrap and alignment settings. Edits reach OnChange subscribers in two
 * ways: each text change made while the box has focus is queued on the dispatcher, and losing
 * focus after such a change raises OnChange once more.
 */
using System;
using System.Drawing;
using System.Windows;
using System.Windows.Data;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Animation;
using System.Windows.Threading;

namespace Elmerio.TD.Runtime.Wpf.Emulation.DataGrid
{
  using Telerik.Windows;
  using Telerik.Windows.Controls;
  using Telerik.Windows.Controls.GridView;
  using Common;

  public class TextColumn : GridViewBoundColumnBase, IDataGridTextColumn
  {
    /// <summary>
    /// Protected so subclasses can use them; DateTimeColumn sets bindPath from its own BindingPath.
    /// </summary>
    protected string bindPath;
    protected Font font;

    private int maxDataLength = -1;
    /// <summary>
    /// True while the edit box lacks focus, and while a queued change is being delivered, so
    /// TextChanged is not forwarded then. It starts true, so text set before the box gets focus is
    /// not reported.
    /// </summary>
    private bool ignoreEvent = true;
    private bool wordWrap = false;
    /// <summary>
    /// Records that a change was forwarded since the edit box was created or last lost focus, so
    /// LostFocus raises OnChange one more time.
    /// </summary>
    private bool isTextChanged = false;


    public TextColumn()
    {
      IsReadOnly = false;
      IsFilterable = false;
      this.EditTriggers = GridViewEditTriggers.CurrentCellClick;
      this.HeaderTextAlignment = TextAlignment.Center;
    }
    
    public int MaxLength
    {
      get { return maxDataLength; }
      set { maxDataLength = value; }
    }

    public override System.Windows.FrameworkElement CreateCellElement(GridViewCell cell, object dataItem)
    {
      var edl = (base.CreateCellElement(cell, dataItem) as TextBlock);
      var grid = (Parent as ExtendedDataGrid);
      var attrs = grid.GetCellProperties(cell);

      cell.Padding = ExtendedDataGrid.PaddingZero;

      var color = (System.Drawing.Color)attrs[CellProperty.TextColor];
      if (color != System.Drawing.Color.Empty)
      {
        edl.Foreground = (color == System.Drawing.Color.Transparent ? System.Windows.Media.Brushes.Transparent :
            new SolidColorBrush(System.Windows.Media.Color.FromRgb(color.R, color.G, color.B)) as System.Windows.Media.Brush);
      }
      else if (IsReadOnly && grid.ReadLocalValue(Control.ForegroundProperty) == DependencyProperty.UnsetValue)
      {
        edl.Foreground = ExtendedDataGrid.ReadOnlyBrush;
      }
      else
      {
        edl.Foreground = cell.ParentRow.Foreground;
      }

      color = (System.Drawing.Color)attrs[CellProperty.BackgroundColor];
      if (color != System.Drawing.Color.Empty)
      {
        // The background is set later on the dispatcher at Render priority rather than during
        // creation; the lambda captures the colour read just above.
        Dispatcher.BeginInvoke( (Action)(() =>
          {
            cell.Background = new SolidColorBrush(System.Windows.Media.Color.FromRgb(color.R, color.G, color.B));
          }), DispatcherPriority.Render);
      }

      if (font != null)
        Utils.SetFont(edl, font);

      // Without word wrap, overlong text is cut and ends in an ellipsis instead of wrapping.
      if (wordWrap)
        edl.TextWrapping = System.Windows.TextWrapping.Wrap;
      else
        edl.TextTrimming = TextTrimming.CharacterEllipsis;

      edl.FlowDirection = FlowDirection;

      Label rval = new Label
        {
          Content = edl,
          Style = edl.Style,
          Padding = new Thickness(3, 1, 3, 1)
        };

      Utils.SetTextAlignment(rval, TextAlignment);

      cell.HorizontalContentAlignment = HorizontalAlignment.Stretch;

      if (ToolTip as string != null && (ToolTip as string).Length > 0)
        rval.ToolTip = ToolTip;

      ImageSource picture = grid.GetCellPicture(cell);

      if (picture != null)
      {
        StackPanel container = new StackPanel();
        System.Windows.Controls.Image image = new System.Windows.Controls.Image();

        container.Orientation = Orientation.Horizontal;
        image.Source = picture;
        image.MaxHeight = 24;
        image.Stretch = System.Windows.Media.Stretch.Uniform;

        container.Children.Add(image);
        container.Children.Add(rval);

        return container;
      }

      return rval;
    }

    public override FrameworkElement CreateCellEditElement(GridViewCell cell, object dataItem)
    {
      var response = base.CreateCellEditElement(cell, dataItem);

      #region fill developer code
      // Only a TextBox edit element is customised; any other element from the base is returned as
      // is.
      if (response is TextBox)
      {
        TextBox textBox = response as TextBox;

        // Focus opens forwarding of TextChanged to OnChange.
        textBox.GotFocus += delegate(object s, RoutedEventArgs e)
          {
            ignoreEvent = false;
          };

        // On leaving the box, a forwarded change raises OnChange once more with the box as sender
        // and null args, then forwarding closes again.
        textBox.LostFocus += delegate(object s, RoutedEventArgs e)
          {
            if (isTextChanged && changed != null)
            {
              changed(textBox, null);
              isTextChanged = false;
            }

            ignoreEvent = true;
          };

        textBox.TextChanged += editElem_TextChanged;

        if (maxDataLength != -1)
          textBox.MaxLength = maxDataLength;

        var grid = (Parent as ExtendedDataGrid);
        var attrs = grid.GetCellProperties(cell);
        var color = (System.Drawing.Color)attrs[CellProperty.TextColor];

        if (color != System.Drawing.Color.Empty)
          textBox.Foreground = new SolidColorBrush(System.Windows.Media.Color.FromRgb(color.R, color.G, color.B));

        if (font != null)
          Utils.SetFont(textBox, font);

        if (wordWrap)
          textBox.TextWrapping = System.Windows.TextWrapping.Wrap;

        textBox.TextAlignment = this.TextAlignment;
        textBox.FlowDirection = FlowDirection;

        textBox.ContextMenu = Utils.CreatePopupMenu(textBox);
        textBox.Padding = ExtendedDataGrid.PaddingZero;
        // Each new edit box starts with no pending change, so LostFocus only reports edits made in
        // this box.
        isTextChanged = false;
      }
      #endregion

      return response;
    }

    private EventHandler changed;

    public event EventHandler OnChange
    {
      add { changed += value; }
      remove { changed -= value; }
    }

    /// <summary>
    /// Trace: typing "a" in the focused box leaves ignoreEvent false, UndoAction is not Clear and
    /// OnChange has subscribers, so isTextChanged becomes true and delivery is queued at Input
    /// priority. While it runs ignoreEvent is true, so text changes made by a subscriber are not
    /// forwarded again. Clear actions and changes without subscribers are not reported.
    /// </summary>
    private void editElem_TextChanged(object sender, System.Windows.Controls.TextChangedEventArgs e)
    {
      if (ignoreEvent)
        return;

      if (e.UndoAction != System.Windows.Controls.UndoAction.Clear && changed != null)
      {
        isTextChanged = true;

        Dispatcher.BeginInvoke((Action)(() =>
        {
          ignoreEvent = true;
          changed(sender, e);
          ignoreEvent = false;
        }), DispatcherPriority.Input);
      }
    }

    #region IDataGridTextColumn implementation
    public object GetCellValue(int rowIdx)
    {
      return (Parent as ExtendedDataGrid).GetCellValue(this, rowIdx);
    }

    public string ColumnId { get; set; }
    public VerticalAlignment VerticalAlignment { get; set; }
    public bool Visible
    {
      get { return IsVisible; }
      set { IsVisible = value; }
    }

    public virtual string BindingPath
    {
      get { return bindPath; }
      set
      {
        Binding readBind = new Binding(value);

        // The display binding uses a converter built with false; the edit binding below uses a
        // separate one built with true.
        readBind.Converter = new TextValueConverter(this, false);

        this.DataMemberBinding = readBind;
        bindPath = value;

        FrameworkElementFactory cellFactory = new FrameworkElementFactory(typeof(TextBlock));

        cellFactory.SetBinding(TextBlock.TextProperty, readBind);
        cellFactory.SetValue(TextBlock.ForegroundProperty, System.Windows.Media.Brushes.Black);

        DataTemplate template = new DataTemplate();
        template.VisualTree = cellFactory;
        this.CellTemplate = template;

        this.CellTemplate.Seal();

        Binding valueBind = new Binding(value);

        valueBind.Converter = new TextValueConverter(this, true);

        FrameworkElementFactory elemFactory = new FrameworkElementFactory(typeof(TextBox));
        elemFactory.SetBinding(TextBox.TextProperty, valueBind);

        DataTemplate editTemplate = new DataTemplate();
        editTemplate.VisualTree = elemFactory;
        this.CellEditTemplate = editTemplate;

        this.CellEditTemplate.Seal();

        // Names TextBox.Text as the edit element's value property, matching the edit template's
        // binding.
        BindingTarget = System.Windows.Controls.TextBox.TextProperty;
      }
    }

    public string HeaderText { get { return Header as string; } set { Header = value; } }
    public double ColumnWidth { get { return Width.Value; } set { Width = new GridViewLength(value); } }
    public string Format { get { return this.DataFormatString; } set { this.DataFormatString = value; } }
    public Font Font
    {
      get { return font; }
      set
      {
        // Comparison is by reference; changing the font rebinds the whole parent grid, when the
        // column is in an ExtendedDataGrid, so existing cells pick it up.
        if (value != font)
        {
          font = value;

          var grid = Parent as ExtendedDataGrid;

          grid?.Rebind();
        }
      }
    }

    public System.Windows.FlowDirection FlowDirection { get; set; }
    public bool WordWrap
    {
      get { return wordWrap; }
      set
      {
        wordWrap = value;
      }
    }

    public TextFormat TextFormat { get; set; }
    #endregion

    // Sinhronization RO both
    public override bool IsReadOnly
    {
      get { return base.IsReadOnly; }
      set
      {
        // Read-only columns drop CellContent from their tab stops and editable ones add it back;
        // the constructor's IsReadOnly = false runs this setter.
        base.IsReadOnly = value;
        if (value)
          this.TabStopMode &= ~GridViewTabStop.CellContent;
        else
          this.TabStopMode |= GridViewTabStop.CellContent;
      }
    }




    #region IDataGridColumn Members

    /// <summary>
    /// Explicit interface members forward to the column's inherited TextAlignment, IsFrozen and
    /// ToolTip.
    /// </summary>
    TextAlignment IDataGridColumn.TextAlignment
    {
      get
      {
        return TextAlignment;
      }
      set
      {
        TextAlignment = value;
      }
    }

    bool IDataGridColumn.IsFrozen
    {
      get
      {
        return IsFrozen;
      }
    }

    object IDataGridColumn.ToolTip
    {
      get
      { 
        return ToolTip; 
      }
      set
      {
        ToolTip = value;
      }
    }

    #endregion
  }
}
