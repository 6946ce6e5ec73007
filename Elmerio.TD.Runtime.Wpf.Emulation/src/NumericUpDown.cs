/*
 * A decimal spin box made of a TextBox and two RepeatButtons, where Value is a dependency property
 * that CoerceValue clamps to Minimum..Maximum before it is stored. Every stored change goes
 * through OnValueChanged, which rewrites the text and raises the bubbling ValueChanged event.
 * Button clicks, typed text and bindings all share this one path.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using Key = System.Windows.Input.Key;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    /// <summary>A number field with up and down buttons, between Minimum and Maximum.</summary>
    public class NumericUpDown : UserControl
    {
        /// <summary>
        /// Two-way by default, so a binding writes back each clicked or typed value. Coercion runs
        /// on every set: with the default 0..255 range, Value = 300 stores 255.
        /// </summary>
        public static readonly DependencyProperty ValueProperty = DependencyProperty.Register("Value", typeof(decimal), typeof(NumericUpDown),
            new FrameworkPropertyMetadata(0m, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, OnValueChanged, CoerceValue));

        public static readonly RoutedEvent ValueChangedEvent = EventManager.RegisterRoutedEvent("ValueChanged", RoutingStrategy.Bubble,
            typeof(RoutedPropertyChangedEventHandler<decimal>), typeof(NumericUpDown));

        private readonly System.Windows.Controls.TextBox text = new System.Windows.Controls.TextBox { VerticalContentAlignment = VerticalAlignment.Center };

        public NumericUpDown()
        {
            // A RepeatButton keeps raising Click while it is held, so holding a button steps Value
            // by Increment again and again until coercion stops it at a range end.
            var up = new System.Windows.Controls.Primitives.RepeatButton { Content = "\u25B2", FontSize = 7, Padding = new Thickness(0) };
            var down = new System.Windows.Controls.Primitives.RepeatButton { Content = "\u25BC", FontSize = 7, Padding = new Thickness(0) };
            up.Click += (s, e) => Value += Increment;
            down.Click += (s, e) => Value -= Increment;
            var buttons = new Grid { Width = 16 };
            buttons.RowDefinitions.Add(new RowDefinition());
            buttons.RowDefinitions.Add(new RowDefinition());
            Grid.SetRow(down, 1);
            buttons.Children.Add(up);
            buttons.Children.Add(down);
            var panel = new DockPanel();
            // The buttons are added first and docked right, so the text box, added last, fills the
            // remaining width.
            DockPanel.SetDock(buttons, Dock.Right);
            panel.Children.Add(buttons);
            panel.Children.Add(text);
            Content = panel;
            // Matches the property default of 0, for which OnValueChanged is not called.
            text.Text = "0";
            text.LostFocus += (s, e) =>
            {
                decimal v;
                // If parsing fails, the text of the current Value is put back instead of the typed
                // input.
                if (decimal.TryParse(text.Text, out v)) Value = v;
                else text.Text = Value.ToString();
            };
        }

        public decimal Minimum { get; set; }
        public decimal Maximum { get; set; } = 255;
        public decimal Increment { get; set; } = 1;

        public decimal Value
        {
            get { return (decimal)GetValue(ValueProperty); }
            set { SetValue(ValueProperty, value); }
        }

        public event RoutedPropertyChangedEventHandler<decimal> ValueChanged
        {
            add { AddHandler(ValueChangedEvent, value); }
            remove { RemoveHandler(ValueChangedEvent, value); }
        }

        private static object CoerceValue(DependencyObject d, object value)
        {
            var box = (NumericUpDown)d;
            // The inner Min caps the value at Maximum and the outer Max lifts it to Minimum: with
            // 0..255, -5 becomes 0 and 300 becomes 255.
            return Math.Max(box.Minimum, Math.Min(box.Maximum, (decimal)value));
        }

        private static void OnValueChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var box = (NumericUpDown)d;
            box.text.Text = e.NewValue.ToString();
            box.RaiseEvent(new RoutedPropertyChangedEventArgs<decimal>((decimal)e.OldValue, (decimal)e.NewValue, ValueChangedEvent));
        }
    }
}
