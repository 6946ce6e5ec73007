// Stand-in for the Telerik WPF controls (outside code no registry serves): called members only,
// written from the callers; each is a plain WPF control of the same role.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://schemas.telerik.com/2008/xaml/presentation", "Telerik.Windows.Controls")]

namespace Telerik.Windows
{
    public class RadRoutedEventArgs : RoutedEventArgs
    {
        public RadRoutedEventArgs() { }
        public RadRoutedEventArgs(RoutedEvent routedEvent) : base(routedEvent) { }
    }
}

namespace Telerik.Windows.Controls
{
    public class RadListBox : ListBox { }
    public class RadButton : Button { }
    public class Separator : System.Windows.Controls.Separator { }
    public class RadContextMenu : ContextMenu { }
    public class RadMenuItem : MenuItem { }

    /// <summary>A named look of the controls.</summary>
    public class Theme
    {
        public Theme(string name) { Name = name; }
        public string Name { get; private set; }
    }

    public static class StyleManager
    {
        public static Theme ApplicationTheme { get; set; }
    }

    public static class ThemeManager
    {
        /// <summary>The standard themes by name; a theme is made on its first use.</summary>
        public static ThemeCollection StandardThemes { get; } = new ThemeCollection();
    }

    public class ThemeCollection
    {
        private readonly Dictionary<string, Theme> themes = new Dictionary<string, Theme>();

        public Theme this[string name]
        {
            get
            {
                Theme theme;
                if (!themes.TryGetValue(name, out theme))
                    themes[name] = theme = new Theme(name);
                return theme;
            }
        }
    }

    public class RadComboBox : ComboBox
    {
        public bool OpenDropDownOnFocus { get; set; }
        /// <summary>
        /// Both settings are only stored here, while in Telerik they decide whether typed text and
        /// the arrow keys select items.
        /// </summary>
        public bool CanAutocompleteSelectItems { get; set; }
        public bool CanKeyboardNavigationSelectItems { get; set; } = true;

        protected override void OnGotKeyboardFocus(System.Windows.Input.KeyboardFocusChangedEventArgs e)
        {
            base.OnGotKeyboardFocus(e);
            if (OpenDropDownOnFocus)
                IsDropDownOpen = true;
        }
    }

    public class RadDateTimePicker : Control
    {
        public static readonly DependencyProperty SelectedDateProperty =
            DependencyProperty.Register("SelectedDate", typeof(DateTime?), typeof(RadDateTimePicker),
                new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));

        public DateTime? SelectedDate
        {
            get { return (DateTime?)GetValue(SelectedDateProperty); }
            set { SetValue(SelectedDateProperty, value); }
        }
    }

    public class RadDatePicker : RadDateTimePicker
    {
        public static readonly RoutedEvent SelectionChangedEvent = Selector.SelectionChangedEvent.AddOwner(typeof(RadDatePicker));

        public event SelectionChangedEventHandler SelectionChanged
        {
            add { AddHandler(SelectionChangedEvent, value); }
            remove { RemoveHandler(SelectionChangedEvent, value); }
        }

        static RadDatePicker()
        {
            SelectedDateProperty.OverrideMetadata(typeof(RadDatePicker), new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) =>
                ((RadDatePicker)d).RaiseEvent(new SelectionChangedEventArgs(SelectionChangedEvent,
                    e.OldValue == null ? new object[0] : new[] { e.OldValue }, e.NewValue == null ? new object[0] : new[] { e.NewValue }))));
        }
    }

    public class RadRangeBase : Control
    {
        public static readonly DependencyProperty ValueProperty =
            DependencyProperty.Register("Value", typeof(double?), typeof(RadRangeBase),
                new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));

        public double? Value
        {
            get { return (double?)GetValue(ValueProperty); }
            set { SetValue(ValueProperty, value); }
        }

        /// <summary>
        /// Value is not kept within Minimum and Maximum here, while Telerik's numeric controls
        /// coerce it into that range.
        /// </summary>
        public double Minimum { get; set; }
        public double Maximum { get; set; } = 100;
    }

    public class RadNumericUpDown : RadRangeBase { }

    /// <summary>A month calendar; SelectionChanged reports the dates picked.</summary>
    public class RadCalendar : Calendar
    {
        public RadCalendar()
        {
            SelectedDatesChanged += (s, e) =>
            {
                if (SelectionChanged != null)
                    SelectionChanged(this, new SelectionChangedEventArgs(Selector.SelectionChangedEvent, e.RemovedItems, e.AddedItems));
            };
        }

        public event SelectionChangedEventHandler SelectionChanged;
        /// <summary>
        /// This is only stored, and the WPF Calendar this stub derives from shows no week numbers.
        /// </summary>
        public bool AreWeekNumbersVisible { get; set; }

        public System.Globalization.CultureInfo Culture
        {
            get { return Language.GetSpecificCulture(); }
            set { Language = System.Windows.Markup.XmlLanguage.GetLanguage(value.IetfLanguageTag); }
        }
    }

    /// <summary>
    /// This is a plain StackPanel that never collapses its content, unlike Telerik's collapsible
    /// panel.
    /// </summary>
    public class RadCollapsiblePanel : StackPanel { }

    // Ribbon
    public static class RibbonBar
    {
        public enum ButtonSize { Small, Medium, Large }
    }

    public enum CollapseThreshold { Auto, None, WhenGroupIsMedium, WhenGroupIsSmall, Never }
    public enum RibbonGroupVariant { Small, Medium, Large, Collapsed }

    /// <summary>A size a ribbon group takes at a priority.</summary>
    public class GroupVariant
    {
        public GroupVariant(RadRibbonGroup group, RibbonGroupVariant variant, int priority)
        {
            Group = group;
            Variant = variant;
            Priority = priority;
        }

        public RadRibbonGroup Group { get; private set; }
        public RibbonGroupVariant Variant { get; private set; }
        public int Priority { get; private set; }
    }

    /// <summary>The ribbon: tabs of groups of buttons; it can be minimised to its tab row.</summary>
    public class RadRibbonBar : Selector
    {
        private bool isMinimized;
        private bool isMinimizedPopupOpen;

        public event EventHandler<RadRoutedEventArgs> MinimizedPopupOpenStateChanged;

        /// <summary>
        /// Both visibilities are only stored here and hide nothing, unlike on Telerik's ribbon.
        /// </summary>
        public Visibility ApplicationButtonVisibility { get; set; }
        public Visibility TitleBarVisibility { get; set; }
        public bool IsMinimizable { get; set; }

        public bool IsMinimized
        {
            get { return isMinimized; }
            set { isMinimized = IsMinimizable && value; }
        }

        /// <summary>While minimised, whether the selected tab shows in a popup.</summary>
        public bool IsMinimizedPopupOpen
        {
            get { return isMinimizedPopupOpen; }
            set
            {
                if (isMinimizedPopupOpen == value) return;
                isMinimizedPopupOpen = value;
                if (MinimizedPopupOpenStateChanged != null)
                    MinimizedPopupOpenStateChanged(this, new RadRoutedEventArgs());
            }
        }

        public RadRibbonTab SelectedTab
        {
            get { return SelectedItem as RadRibbonTab; }
            set { SelectedItem = value; }
        }

        /// <summary>Takes the style of the current theme again.</summary>
        public void ResetTheme()
        {
            ClearValue(StyleProperty);
        }
    }

    public class RadRibbonTab : HeaderedItemsControl
    {
        public bool IsSelected
        {
            get { return Selector.GetIsSelected(this); }
            set { Selector.SetIsSelected(this, value); }
        }

        public void ResetTheme() { ClearValue(StyleProperty); }
    }

    public class RadRibbonGroup : HeaderedItemsControl
    {
        public RadRibbonGroup() { Variants = new ObservableCollection<GroupVariant>(); }
        /// <summary>
        /// Variants are only stored, and this ribbon never shrinks or collapses its groups by them
        /// as Telerik's does.
        /// </summary>
        public ObservableCollection<GroupVariant> Variants { get; private set; }
        public void ResetTheme() { ClearValue(StyleProperty); }
    }

    /// <summary>What the ribbon buttons share: text, small and large image, and size.</summary>
    internal static class RibbonButtonParts
    {
        public static object Content(string text, System.Windows.Media.ImageSource image)
        {
            var panel = new StackPanel();
            if (image != null) panel.Children.Add(new Image { Source = image, Width = image.Width, Height = image.Height });
            panel.Children.Add(new TextBlock { Text = text, TextAlignment = TextAlignment.Center });
            return panel;
        }
    }

    public class RadRibbonButton : Button
    {
        private string text;
        /// <summary>
        /// Content is built only when Text is set, from the Size and image of that moment, so a
        /// later change to Size or the images is not shown, unlike in Telerik. SplitText,
        /// IsAutoSize and the collapse thresholds are only stored.
        /// </summary>
        public string Text { get { return text; } set { text = value; Content = RibbonButtonParts.Content(value, Size == RibbonBar.ButtonSize.Large ? LargeImage : SmallImage); } }
        public bool SplitText { get; set; }
        public System.Windows.Media.ImageSource LargeImage { get; set; }
        public System.Windows.Media.ImageSource SmallImage { get; set; }
        public RibbonBar.ButtonSize Size { get; set; }
        public bool IsAutoSize { get; set; }
        public CollapseThreshold CollapseToSmall { get; set; }
        public CollapseThreshold CollapseToMedium { get; set; }
    }

    public class RadRibbonToggleButton : ToggleButton
    {
        private string text;
        /// <summary>
        /// As with RadRibbonButton, Text must be set after Size and the images for them to show.
        /// </summary>
        public string Text { get { return text; } set { text = value; Content = RibbonButtonParts.Content(value, Size == RibbonBar.ButtonSize.Large ? LargeImage : SmallImage); } }
        public System.Windows.Media.ImageSource LargeImage { get; set; }
        public System.Windows.Media.ImageSource SmallImage { get; set; }
        public RibbonBar.ButtonSize Size { get; set; }
        public bool IsAutoSize { get; set; }
        public CollapseThreshold CollapseToSmall { get; set; }
        public CollapseThreshold CollapseToMedium { get; set; }
    }

    /// <summary>A ribbon button that opens its drop-down content below itself.</summary>
    public class RadRibbonDropDownButton : RadRibbonButton
    {
        public static readonly RoutedEvent DropDownOpeningEvent = EventManager.RegisterRoutedEvent("DropDownOpening", RoutingStrategy.Bubble, typeof(RoutedEventHandler), typeof(RadRibbonDropDownButton));
        public static readonly RoutedEvent DropDownOpenedEvent = EventManager.RegisterRoutedEvent("DropDownOpened", RoutingStrategy.Bubble, typeof(RoutedEventHandler), typeof(RadRibbonDropDownButton));

        public event RoutedEventHandler DropDownOpening { add { AddHandler(DropDownOpeningEvent, value); } remove { RemoveHandler(DropDownOpeningEvent, value); } }
        public event RoutedEventHandler DropDownOpened { add { AddHandler(DropDownOpenedEvent, value); } remove { RemoveHandler(DropDownOpenedEvent, value); } }

        public object DropDownContent { get; set; }

        public bool IsOpen
        {
            // Only a ContextMenu given as DropDownContent can open, and any other content is never
            // shown, whereas Telerik shows any content in its drop-down.
            get { var menu = DropDownContent as ContextMenu; return menu != null && menu.IsOpen; }
            set
            {
                var menu = DropDownContent as ContextMenu;
                if (menu == null || menu.IsOpen == value) return;
                if (value) RaiseEvent(new RoutedEventArgs(DropDownOpeningEvent, this));
                menu.PlacementTarget = this;
                menu.Placement = PlacementMode.Bottom;
                menu.IsOpen = value;
                if (value) RaiseEvent(new RoutedEventArgs(DropDownOpenedEvent, this));
            }
        }

        protected override void OnClick()
        {
            base.OnClick();
            IsOpen = !IsOpen;
        }
    }
}
