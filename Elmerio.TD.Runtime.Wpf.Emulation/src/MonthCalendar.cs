using System;
using System.Globalization;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Input;
using Telerik.Windows.Controls;
using Elmerio.TD.Runtime.i18n;

#if !RUNTIMEDLL
using Elmerio.TD.Common;
#else
using Elmerio.TD.Runtime;
#endif

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
	public class MonthCalendar : StackPanel, IControl
	{
		public MonthCalendar()
		{
            topPanel = new StackPanel();
            topPanel.Background = System.Windows.Media.Brushes.White;
            
            calendar = new RadCalendar();
            calendar.Margin = new Thickness(1);
            calendar.AreWeekNumbersVisible = false;
            buttonPanel = new StackPanel();
            buttonPanel.Margin = new Thickness(0, 4, 0, 5);
            buttonPanel.Orientation = System.Windows.Controls.Orientation.Horizontal;
            buttonPanel.HorizontalAlignment = System.Windows.HorizontalAlignment.Center;
            todayButton = new Button();
            todayButton.Content = Strings.MonthToday;
            todayButton.Visibility = Visibility.Collapsed;
            noneButton = new Button();
            noneButton.Content = Strings.MonthNone;
            noneButton.Margin = new Thickness(10, 0, 0, 0);
            noneButton.Visibility = Visibility.Collapsed;
            controls = new ControlList(this);
			Focusable = true;
            Background = System.Windows.Media.Brushes.Transparent;

            SetCalendarDayNames();
            
            Children.Add(topPanel);
            topPanel.Children.Add(calendar);
            topPanel.Children.Add(buttonPanel);
            buttonPanel.Children.Add(todayButton);
            buttonPanel.Children.Add(noneButton);
            calendar.SelectedDate = DateTime.Now.Date;
			todayButton.Click += new RoutedEventHandler(TodayClicked);
            noneButton.Click += new RoutedEventHandler(NoneClicked);
			calendar.SelectionChanged += new System.Windows.Controls.SelectionChangedEventHandler(HandleSelectedDatesChanged);
			noneButtonClickProcessed = false;
			todayButtonClickProcessed = false;
		}

		private ControlList controls;
		private System.Drawing.Color backColor;
		private System.Drawing.Color foreColor;

		private RadCalendar calendar;
		private Button todayButton;
		private Button noneButton;
		private StackPanel buttonPanel;
		private StackPanel topPanel;
		// This flag is used to remember whether the None or Today button was clicked.
		// In any version of Runtime which contains these buttons in a calendar control,
		// clicking on them raises a Click event.  Runtime doesn't seem to have anything
		// in the calendar control that indicates this is happening other than the
		// OnClick event.  
		private bool noneButtonClickProcessed;
		private bool todayButtonClickProcessed;

		public double FontSize { get { return (double) GetValue(System.Windows.Controls.Control.FontSizeProperty); } set { SetValue(System.Windows.Controls.Control.FontSizeProperty, value); } }
		public FontStretch FontStretch { get { return (FontStretch) GetValue(System.Windows.Controls.Control.FontStretchProperty); } set { SetValue(System.Windows.Controls.Control.FontStretchProperty, value); } }
		public FontStyle FontStyle { get { return (FontStyle) GetValue(System.Windows.Controls.Control.FontStyleProperty); } set { SetValue(System.Windows.Controls.Control.FontStyleProperty, value); } }
		public FontWeight FontWeight { get { return (FontWeight) GetValue(System.Windows.Controls.Control.FontWeightProperty); } set { SetValue(System.Windows.Controls.Control.FontWeightProperty, value); } }
		public FontFamily FontFamily { get { return (FontFamily) GetValue(System.Windows.Controls.Control.FontFamilyProperty); } set { SetValue(System.Windows.Controls.Control.FontFamilyProperty, value); } }

		public DateTime SelectionStart
		{
			get { return calendar.SelectedDate.GetValueOrDefault(); }
			set
			{
				calendar.SelectedDate = value;
				calendar.DisplayDate = value;
			}
		}
		
		public int TabIndex { get; set; }

		/// <summary>
		/// Not applicable; but keep it here in case it's used in Elmerio panels
		/// </summary>
		public System.Drawing.Color TrailingForeColor { get; set; }
		
		/// <summary>
		/// Indicate whether the "Today" button is shown
		/// </summary>
		public bool ShowToday
		{
			get { return todayButton.Visibility == Visibility.Visible; }
			set { todayButton.Visibility = value == true ? Visibility.Visible : Visibility.Collapsed; }
		}
			
		/// <summary>
		/// Indicate whether the "None" button is shown
		/// </summary>
		public bool ShowNone
		{
			get { return noneButton.Visibility == Visibility.Visible; }
			set { noneButton.Visibility = value == true ? Visibility.Visible : Visibility.Collapsed; }
		}

		/// <summary>
		/// Indicate whether week numbers are shown
		/// </summary>
		public bool ShowWeekNumbers
		{
			get { return calendar.AreWeekNumbersVisible; }
			set { calendar.AreWeekNumbersVisible = value; }
		}

		protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
		{
			base.OnPropertyChanged(e);
			if (e.Property == System.Windows.Controls.Control.FontSizeProperty)
				calendar.FontSize = FontSize;
			else if (e.Property == System.Windows.Controls.Control.FontStretchProperty)
				calendar.FontStretch = FontStretch;
			else if (e.Property == System.Windows.Controls.Control.FontWeightProperty)
				calendar.FontWeight = FontWeight;
			else if (e.Property == System.Windows.Controls.Control.FontStyleProperty)
				calendar.FontStyle = FontStyle;
			else if (e.Property == System.Windows.Controls.Control.FontFamilyProperty)
				calendar.FontFamily = FontFamily;
		}

		private void TodayClicked(object sender, RoutedEventArgs e)
		{
			todayButtonClickProcessed = true;
			try
			{
				calendar.SelectedDate = DateTime.Today;
				calendar.DisplayDate = DateTime.Today;
				OnSelectedDateChanged(e);
				OnClick(e);
			}
			finally
			{
				todayButtonClickProcessed = false;
			}

		}

		private void NoneClicked(object sender, RoutedEventArgs e)
		{
			noneButtonClickProcessed = true;
			try
			{
				calendar.SelectedDate = null;
				OnSelectedDateChanged(e);
				OnClick(e);
			}
			finally
			{
				noneButtonClickProcessed = false;
			}
		}

		private void HandleSelectedDatesChanged(object sender, System.Windows.Controls.SelectionChangedEventArgs e)
		{
			MouseButtonState btn = Mouse.LeftButton;
               
            if (!noneButtonClickProcessed && !todayButtonClickProcessed)
            {
                // Don't call this method if this change is the result of one of the
                // buttons being clicked.
                OnSelectedDateChanged(e);
                if (btn == MouseButtonState.Pressed)
                {
                    OnClick(e);
                }
            }
		}

		public virtual void OnSelectedDateChanged(EventArgs args)
		{
		}

		/// <summary>
		/// Shorten the calendar day captions to one letter
		/// Code is very odd as the localization info seems to be read only
		/// </summary>
		private void SetCalendarDayNames() 
		{
			string[] ss;
			int ii = 0;
			CultureInfo ci = System.Globalization.CultureInfo.CurrentCulture.Clone() as CultureInfo;
			ss = new string[ci.DateTimeFormat.AbbreviatedDayNames.Length];
			foreach (string s in ci.DateTimeFormat.AbbreviatedDayNames)
			{
				if (s.Length > 1)
					ss[ii] = s.Substring(0, 1);
				else
					ss[ii] = s;
				ii += 1;
			}
			
			ci.DateTimeFormat.AbbreviatedDayNames = ss;
			calendar.Culture = ci;
		}
		
		/// <summary>
		/// Set the date for the calendar
		/// </summary>
		public void SetDate(DateTime date)
		{
            calendar.SelectedDate = date;
			calendar.DisplayDate = date;
		}

		public string BaseTypeName { get; set; }
		public string StatusText { get; set; }
		public bool FontUnderline { get; set; }
		public bool FontStrikethrough { get; set; }

		[System.ComponentModel.Browsable(false)]
		public double Bottom { get { return Utils.GetBottom(this); } set { Utils.SetBottom(this, value); } }
		[System.ComponentModel.Browsable(false)]
		public ControlList Controls { get { return controls; } }
		[System.ComponentModel.Browsable(false)]
		[System.ComponentModel.TypeConverter(typeof(System.Drawing.ColorConverter))]
		public System.Drawing.Color BackColor { get { return backColor.IsEmpty ? Utils.GetBackColor(this) : backColor; } set { backColor = value; Utils.SetBackColor(this, value); } }
		[System.ComponentModel.Browsable(false)]
		public bool Enabled { get { return Utils.GetEnabled(this); } set { Utils.SetEnabled(this, value); } }
		[System.ComponentModel.Browsable(false)]
		public bool Focused { get; set; }
		[System.ComponentModel.Browsable(false)]
		public System.Drawing.Font Font { get { return Utils.GetFont(this); } set { Utils.SetFont(this, value); } }
		[System.ComponentModel.Browsable(false)]
		[System.ComponentModel.TypeConverter(typeof(System.Drawing.ColorConverter))]
		public System.Drawing.Color ForeColor { get { return foreColor.IsEmpty ? Utils.GetForeColor(this) : foreColor; } set { foreColor = value; Utils.SetForeColor(this, value); } }
		public string InternalName { get; set; }
		[System.ComponentModel.Browsable(false)]
		public System.IntPtr Handle { get { return new System.IntPtr(0); } }
		[System.ComponentModel.Browsable(false)]
		public bool IsDisposed { get; set; }
		[System.ComponentModel.Browsable(false)]
		public double Left { get { return Utils.GetLeft(this); } set { Utils.SetLeft(this, value); } }
		[System.ComponentModel.Browsable(false)]
		public IControl ParentControl { get { return Utils.GetParentControl(this); } set { Utils.SetParentControl(this, value); } }
		[System.ComponentModel.Browsable(false)]
		public Form ParentForm { get { return FindForm(); } }
		[System.ComponentModel.Browsable(false)]
		public double Right { get { return Utils.GetRight(this); } set { Utils.SetRight(this, value); } }
		[System.ComponentModel.Browsable(false)]
		public System.Windows.Size Size { get { return Utils.GetSize(this); } set { Utils.SetSize(this, value); } }
		[System.ComponentModel.Browsable(false)]
		public bool TabStop { get { return Utils.GetTabStop(this); } set { Utils.SetTabStop(this, value); } }
		[System.ComponentModel.Browsable(false)]
		public virtual string Text { get { return Utils.GetText(this); } set { Utils.SetText(this, value); } }
		[System.ComponentModel.Browsable(false)]
		public double Top { get { return Utils.GetTop(this); } set { Utils.SetTop(this, value); } }
		[System.ComponentModel.Browsable(false)]
		public bool Visible { get { return Utils.GetVisible(this); } set { Utils.SetVisible(this, value); } }


		public void BringToFront() { Utils.BringToFront(this); }
		public void DoDragDrop(object value, DragDropEffects effects) { DragDrop.DoDragDrop(this, value, effects); }
		public void Dispose() { IsDisposed = true; }
		public Form FindForm() { return Form.FindForm(this); }
		public void Hide() { Visible = false; }
		public void Invalidate() { }
		public void Select() { Utils.Select(this); }
		protected void SetStyle(ControlStyles flag, bool value) { }
		public void Refresh() { }
		public void Show() { Visible = true; }
		public void Update() { }
		public virtual void OnClick(EventArgs e) { }
		public virtual void OnGotFocus(EventArgs arg) { }
		public virtual void OnEnter(EventArgs arg) { }
		public virtual void OnGiveFeedback(GiveFeedbackEventArgs gfbevent) { }
		public virtual void OnLeave(EventArgs arg) { }
		public virtual void OnLostFocus(EventArgs arg) { }
		public virtual void OnKeyDown(KeyEventArgs args) { }
		public virtual void OnKeyPress(KeyEventArgs args) { }
		public virtual void OnKeyUp(KeyEventArgs args) { }
		public virtual void OnMouseDown(MouseEventArgs arg) { }
		public virtual void OnMouseEnter(EventArgs arg) { }
		public virtual void OnMouseMove(MouseEventArgs arg) { }
		public virtual void OnMouseUp(MouseEventArgs arg) { }
		public virtual void OnDoubleClick(EventArgs arg) { }
		public virtual void OnDragDrop(DragEventArgs arg) { }
		public virtual void OnDragEnter(DragEventArgs arg) { }
		public virtual void OnDragLeave(DragEventArgs arg) { }
		public virtual void OnDragStart(DragEventArgs arg) { }
		public virtual void OnDragOver(DragEventArgs arg) { }
		public virtual void OnQueryContinueDrag(QueryContinueDragEventArgs args) { }
		public virtual void OnValidating(System.ComponentModel.CancelEventArgs args) { }
		object IControl.ToolTip { get { return ToolTip; } set { ToolTip = value; } }
		protected override void OnRenderSizeChanged(SizeChangedInfo sizeInfo)
		{
			base.OnRenderSizeChanged(sizeInfo);
		}
	}
}
