/*
 * Provides a grid column that shows bound values masked with asterisks and edits them in a
 * PasswordBox. Setting BindingPath builds both templates: the display TextBlock binds through
 * PasswordColumnConverter, and the edit template hosts PasswordColumnTextBox, whose Text
 * dependency property binds plainly to the same path. CreateCellElement and CreateCellEditElement
 * then dress the created elements with the parent ExtendedDataGrid's per-cell colours and picture
 * and with the column's font, wrap, flow and alignment settings, so they expect that grid as the
 * parent. Typing flows from PasswordBox.PasswordChanged into Text, then through the box's
 * TextChanged to OnChange subscribers.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.Text;
using System.Windows;
using System.Windows.Data;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Animation;

namespace Elmerio.TD.Runtime.Wpf.Emulation.DataGrid
{
  using Telerik.Windows;
  using Telerik.Windows.Controls;
  using Telerik.Windows.Controls.GridView;
  using Common;

  public class PasswordColumn : GridViewBoundColumnBase, IDataGridTextColumn
  {
    private string bindPath;
    private Font font;

    /// <summary>
    /// One converter instance masks the display binding of this column.
    /// </summary>
    PasswordColumnConverter converter;

    /// <summary>
    /// -1 means no limit; any other value is copied to the edit box's MaxLength when an edit
    /// element is created.
    /// </summary>
    private int maxDataLength = -1;
    private bool wordWrap = false;

    /// <summary>
    /// Backing delegate for the OnChange event; passBox_TextChanged invokes it for each password
    /// edit.
    /// </summary>
    private EventHandler changed;

    public PasswordColumn()
    {
      IsReadOnly = false;
      IsFilterable = false;
      converter = new PasswordColumnConverter(this);
      this.EditTriggers = GridViewEditTriggers.CurrentCellClick;
      this.HeaderTextAlignment = TextAlignment.Center;
    }

    public int MaxLength
    {
      get { return maxDataLength; }
      set { maxDataLength = value; }
    }

    public override FrameworkElement CreateCellElement(Telerik.Windows.Controls.GridView.GridViewCell cell, object dataItem)
    {
      // The element comes from the CellTemplate set up by BindingPath, so the cast yields the
      // masked TextBlock.
      TextBlock edl = (base.CreateCellElement(cell, dataItem) as TextBlock);
      ExtendedDataGrid grid = (Parent as ExtendedDataGrid);
      CellProperties attrs = grid.GetCellProperties(cell);

      // Cell properties hold System.Drawing colours, and Color.Empty means no per-cell colour, in
      // which case the grid's Foreground is used. Transparent gets the WPF transparent brush
      // because FromRgb drops alpha: Transparent has R, G and B of 255, so FromRgb would give
      // opaque white.
      System.Drawing.Color color = (System.Drawing.Color)attrs[CellProperty.TextColor];

      if (color != System.Drawing.Color.Empty)
      {
        if (color == System.Drawing.Color.Transparent)
          edl.Foreground = System.Windows.Media.Brushes.Transparent;
        else
          edl.Foreground = new SolidColorBrush(System.Windows.Media.Color.FromRgb(color.R, color.G, color.B));
      }
      else
      {
        edl.Foreground = grid.Foreground;
      }

      // The background goes on the cell rather than the TextBlock; with an empty colour the cell
      // background is left as it is.
      color = (System.Drawing.Color)attrs[CellProperty.BackgroundColor];

      if (color != System.Drawing.Color.Empty)
        cell.Background = new SolidColorBrush(System.Windows.Media.Color.FromRgb(color.R, color.G, color.B));

      if (font != null)
        Utils.SetFont(edl, font);

      if (wordWrap)
        edl.TextWrapping = System.Windows.TextWrapping.Wrap;

      edl.FlowDirection = FlowDirection;

      // The TextBlock sits inside a Label so SetAlignment can place it horizontally within the
      // stretched cell; the transparent label background lets the cell background show.
      Label rval = new Label
        {
          Content = edl,
          Style = edl.Style,
          Background = System.Windows.Media.Brushes.Transparent
        };

      SetAlignment(rval);

      cell.HorizontalContentAlignment = HorizontalAlignment.Stretch;

      // The tooltip is copied only when it is a non-empty string; tooltip objects of other types
      // are not put on the label.
      if (ToolTip as string != null && (ToolTip as string).Length > 0)
        rval.ToolTip = ToolTip;

      // When the grid has a picture for this cell, it is placed to the left of the text in a
      // horizontal StackPanel, scaled uniformly to at most 24 units high.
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

    public override FrameworkElement CreateCellEditElement(Telerik.Windows.Controls.GridView.GridViewCell cell, object dataItem)
    {
      // The edit element comes from the CellEditTemplate built by BindingPath, so the cast yields
      // a PasswordColumnTextBox.
      PasswordColumnTextBox passBox = (base.CreateCellEditElement(cell, dataItem) as PasswordColumnTextBox);

      #region fill developer code
      // Each new edit box forwards its TextChanged to OnChange subscribers through
      // passBox_TextChanged.
      passBox.TextChanged += passBox_TextChanged;

      if (maxDataLength != -1)
        passBox.MaxLength = maxDataLength;

      var grid = (Parent as ExtendedDataGrid);
      var attrs = grid.GetCellProperties(cell);
      var color = (System.Drawing.Color)attrs[CellProperty.TextColor];

      // Only a non-empty per-cell text colour is applied; otherwise the PasswordBox keeps its own
      // foreground.
      if (color != System.Drawing.Color.Empty)
      {
        passBox.Foreground = new SolidColorBrush(System.Windows.Media.Color.FromRgb(color.R, color.G, color.B));
      }

      if (font != null)
      {
        // The font goes on the inner PasswordBox, the control that draws the masked characters.
        Utils.SetFont(passBox.PasswordBox, font);
      }

      passBox.TextAlignment = this.TextAlignment;
      passBox.FlowDirection = FlowDirection;
      #endregion

      return passBox;
    }

    void passBox_TextChanged(object sender, EventArgs e)
    {
      if (changed != null)
        changed(sender, e);
    }
    private void editElem_TextChanged(object sender, System.Windows.Controls.TextChangedEventArgs e)
    {
      if (e.UndoAction != System.Windows.Controls.UndoAction.Clear && changed != null)
        changed(sender, e);
    }

    /// <summary>
    /// Maps the column's TextAlignment onto the label's HorizontalAlignment: Justify becomes
    /// Stretch, and any value not listed falls back to Left.
    /// </summary>
    private void SetAlignment(Label label)
    {
      HorizontalAlignment align;

      switch (TextAlignment)
      {
        case TextAlignment.Left:
          align = HorizontalAlignment.Left;
          break;
        case TextAlignment.Center:
          align = HorizontalAlignment.Center;
          break;
        case TextAlignment.Right:
          align = HorizontalAlignment.Right;
          break;
        case TextAlignment.Justify:
          align = HorizontalAlignment.Stretch;
          break;
        default:
          align = HorizontalAlignment.Left;
          break;
      }

      label.HorizontalAlignment = align;
    }

    #region IDataGridTextColumn implementation
    /// <summary>
    /// Reads the value through the parent grid, so it expects the column to sit in an
    /// ExtendedDataGrid.
    /// </summary>
    public object GetCellValue(int rowIdx)
    {
      return (Parent as ExtendedDataGrid).GetCellValue(this, rowIdx);
    }

    public event EventHandler OnChange
    {
      add { changed += value; }
      remove { changed -= value; }
    }

    public string ColumnId { get; set; }
    public VerticalAlignment VerticalAlignment { get; set; }
    public bool Visible
    {
      get { return IsVisible; }
      set { IsVisible = value; }
    }
    public string BindingPath
    {
      get { return bindPath; }
      set
      {
        // The binding with the masking converter feeds the display TextBlock; the edit box gets a
        // plain binding on the Text property of PasswordColumnTextBox.
        Binding readBind = new Binding(value);
        this.DataMemberBinding = readBind;
        bindPath = value;

        FrameworkElementFactory cellFactory = new FrameworkElementFactory(typeof(TextBlock));
        readBind.Converter = converter;

        cellFactory.SetBinding(TextBlock.TextProperty, readBind);
        cellFactory.SetValue(TextBlock.ForegroundProperty, System.Windows.Media.Brushes.Black);

        DataTemplate template = new DataTemplate();
        template.VisualTree = cellFactory;
        this.CellTemplate = template;

        // Sealing makes the template read-only; a later BindingPath assignment builds new
        // templates instead of changing these.
        this.CellTemplate.Seal();

        FrameworkElementFactory elemFactory = new FrameworkElementFactory(typeof(PasswordColumnTextBox));
        elemFactory.SetBinding(PasswordColumnTextBox.TextProperty, new Binding(value));

        DataTemplate editTemplate = new DataTemplate();
        editTemplate.VisualTree = elemFactory;
        this.CellEditTemplate = editTemplate;

        this.CellEditTemplate.Seal();

        // Names the edit element's property that carries the value, matching the plain Text
        // binding above.
        BindingTarget = PasswordColumnTextBox.TextProperty;
      }
    }
    public string HeaderText { get { return Header as string; } set { Header = value; } }
    public double ColumnWidth { get { return Width.Value; } set { Width = new GridViewLength(value); } }
    public string Format { get { return DataFormatString; } set { DataFormatString = value; } }
    public Font Font
    {
      get { return font; }
      set
      {
        // The comparison is by reference: a new Font instance rebinds the parent grid when there
        // is one, while assigning the same instance does nothing.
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
        // Read-only columns drop CellContent from their tab stops so Tab skips their content, and
        // editable ones add it back. The constructor's IsReadOnly = false runs this setter, so a
        // new column starts as a content tab stop.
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

    /// <summary>
    /// Display converter: any value whose string form is non-empty becomes that many asterisks,
    /// e.g. "abc" gives "***"; null becomes an empty string through Convert.ToString.
    /// </summary>
    internal class PasswordColumnConverter : IValueConverter
    {
      PasswordColumn passCol;

      internal PasswordColumnConverter(PasswordColumn passCol)
      {
        this.passCol = passCol;
      }

      public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
      {
        try
        {
          var rval = System.Convert.ToString(value);

          if (!string.IsNullOrEmpty(rval))
          {
            StringBuilder sb = new StringBuilder(rval.Length);

            sb.Append('*', rval.Length);
            rval = sb.ToString();
          }
          
          return rval; 
        }
        catch (Exception)
        {
          // If conversion throws, the original value is returned unchanged.
          return value;
        }
      }

      /// <summary>
      /// Converts the edited text to the source type. When that throws, an empty string becomes
      /// null and anything else is returned as given; e.g. "" for an int source makes ChangeType
      /// throw, so null is returned.
      /// </summary>
      public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
      {
        try
        {
          return System.Convert.ChangeType(value, targetType);
        }
        catch (Exception)
        {
          if ((value is string) && string.IsNullOrEmpty(value as string))
            return null;

          return value;
        }
      }
    }

    /// <summary>
    /// Makes the password bindable: PasswordBox.Password is not a dependency property, so this
    /// control exposes Text as one, two-way by default and updating its source on every change, and
    /// keeps the two in step in both directions.
    /// </summary>
    internal class PasswordColumnTextBox : ContentControl
    {
      // Using a DependencyProperty as the backing store for Text.  
      public static readonly DependencyProperty TextProperty = DependencyProperty.Register(
        "Text",
        typeof(String),
        typeof(PasswordColumn.PasswordColumnTextBox),
        new FrameworkPropertyMetadata(
          string.Empty,
          FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
          OnTextPropertyChanged,
          null,
          true,
          System.Windows.Data.UpdateSourceTrigger.PropertyChanged));

      private System.Windows.Controls.PasswordBox passwordBox;
      /// <summary>
      /// Raised while PasswordChanged copies the password into Text, so OnTextPropertyChanged does
      /// not write the same value back into the PasswordBox.
      /// </summary>
      private bool internalSet = false;
      public event EventHandler TextChanged;


      public PasswordColumnTextBox()
      {
        passwordBox = new System.Windows.Controls.PasswordBox();
        passwordBox.PasswordChar = '*';
        passwordBox.PasswordChanged += new RoutedEventHandler(passwordBox_PasswordChanged);
        Content = passwordBox;
      }

      internal System.Windows.Controls.PasswordBox PasswordBox
      {
        get { return passwordBox; }
      }

      internal int MaxLength
      {
        set { passwordBox.MaxLength = value; }
      }

      /// <summary>
      /// Hides the inherited Foreground and sends the brush to the inner PasswordBox instead.
      /// </summary>
      internal System.Windows.Media.SolidColorBrush Foreground
      {
        set { passwordBox.Foreground = value; }
      }

      /// <summary>
      /// Same mapping as SetAlignment, applied to the PasswordBox's HorizontalContentAlignment.
      /// </summary>
      internal TextAlignment TextAlignment
      {
        set
        {
          HorizontalAlignment align;

          switch (value)
          {
            case TextAlignment.Left:
              align = HorizontalAlignment.Left;
              break;
            case TextAlignment.Center:
              align = HorizontalAlignment.Center;
              break;
            case TextAlignment.Right:
              align = HorizontalAlignment.Right;
              break;
            case TextAlignment.Justify:
              align = HorizontalAlignment.Stretch;
              break;
            default:
              align = HorizontalAlignment.Left;
              break;
          }

          passwordBox.HorizontalContentAlignment = align;
        }
      }

      /// <summary>
      /// For each password edit, copies Password into Text with internalSet raised, then raises
      /// TextChanged with the PasswordBox as sender.
      /// </summary>
      private void passwordBox_PasswordChanged(object sender, RoutedEventArgs e)
      {
        internalSet = true;
        this.Text = passwordBox.Password;
        internalSet = false;

        if (TextChanged != null)
          TextChanged(sender, e);
      }

      /// <summary>
      /// Pushes Text changes that come from outside, such as the binding, into the PasswordBox;
      /// changes that started in the PasswordBox are skipped through internalSet.
      /// </summary>
      private static void OnTextPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
      {
        var c = d as PasswordColumn.PasswordColumnTextBox;

        if (c != null && !c.internalSet)
          c.passwordBox.Password = e.NewValue as string;
      }

      public string Text
      {
        get { return GetValue(PasswordColumnTextBox.TextProperty) as string; }
        set { SetValue(PasswordColumnTextBox.TextProperty, value); }
      }
    }
  }
}
