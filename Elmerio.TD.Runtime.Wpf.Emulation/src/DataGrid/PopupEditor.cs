/*
 * Popup that hosts a multi-line, wrapping TextBox inside a fixed-height ScrollViewer and serves as
 * the edit element of a PopupEditColumn cell. The column sets the width, binding, max length and
 * Cell, then opens it. On Opened the current text is saved, and Escape restores that text and
 * closes the popup. On Closed the cell leaves edit mode, and if the text differs from the saved
 * value the column's DoOnChange receives the old and new text. Cell must be assigned before the
 * popup opens, because the handlers read it.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using Telerik.Windows.Controls.GridView;
using System.Windows.Media;
using System.Windows.Data;

namespace Elmerio.TD.Runtime.Wpf.Emulation.DataGrid
{
    public class PopupEditor : Popup, ICellControl
    {
        private TextBox textbox;
        private string beginEditValue;

        /// <summary>
        /// Static, so every editor instance shares the one brush.
        /// </summary>
        static SolidColorBrush background = new SolidColorBrush( Color.FromRgb( 255, 221, 153 ) );

        public PopupEditor()
        {
            Height = 150;

            textbox = new TextBox();
            textbox.AcceptsReturn = true;
            textbox.Background = background;
            textbox.TextWrapping = System.Windows.TextWrapping.Wrap;
            textbox.ContextMenu = Utils.CreatePopupMenu( textbox );
            textbox.PreviewKeyUp += HandlePreviewKeyUp;

            // RelativePoint with zero offsets puts the popup's top-left corner at the top-left
            // corner of its PlacementTarget, which the column sets to the cell.
            Placement = System.Windows.Controls.Primitives.PlacementMode.RelativePoint;
            this.HorizontalOffset = 0;
            this.VerticalOffset = 0;

            ScrollViewer sv = new ScrollViewer();

            sv.Height = 150;
            sv.Content = textbox;

            this.Child = sv;
            // With StaysOpen false, a click outside closes the popup, and editing then ends
            // through the Closed handler.
            this.StaysOpen = false;

            this.Opened += PopupEditor_Opened;
            this.Closed += PopupEditor_Closed;
            textbox.LostKeyboardFocus += new KeyboardFocusChangedEventHandler( textbox_LostFocus );
        }

        void textbox_LostFocus( object sender, KeyboardFocusChangedEventArgs e )
        {
            // If keyboard focus leaves the text box while its cell is still current and the box
            // still reports IsFocused, focus is requested back.
            if (Cell.IsCurrent && textbox.IsFocused)
                textbox.Focus();
        }

        void PopupEditor_Opened( object sender, System.EventArgs e )
        {
            beginEditValue = textbox.Text;
        }

        void PopupEditor_Closed( object sender, System.EventArgs e )
        {
            Cell.IsInEditMode = false;

            // Uses ordinal string comparison, so typing and then deleting back to the original
            // text counts as no change and DoOnChange is not called.
            if (beginEditValue != textbox.Text)
            {
                // Assumes the cell belongs to a PopupEditColumn; with any other column, c is null
                // and the call throws.
                PopupEditColumn c = this.Cell.Column as PopupEditColumn;
                c.DoOnChange( this.Cell, beginEditValue, textbox.Text );
            }
        }

        public void SetEditorWidth( double width )
        {
            textbox.Width = width;
        }

        public void SetEditorBinding( Binding binding )
        {
            textbox.SetBinding( TextBox.TextProperty, binding );
        }

        public void SetFocusToEditor()
        {
            // Queued on the Dispatcher so that focus is requested after the popup's content is
            // shown, not while it is still opening.
            this.Dispatcher.BeginInvoke( new Action( () =>
                {
                    textbox.Focus();
                } ), null );
        }

        public string Text
        {
            get
            {
                return textbox.Text;
            }
            set
            {
                textbox.Text = value;
            }
        }

        /// <summary>
        /// Write-only; the value is passed on to the TextBox, which limits typed input to that many
        /// characters.
        /// </summary>
        public int MaxLength
        {
            set
            {
                textbox.MaxLength = value;
            }
        }

        void HandlePreviewKeyUp( object sender, System.Windows.Input.KeyEventArgs e )
        {
            if (e.Key == Key.Escape)
            {
                // Restoring the text first matters. The two-way binding pushes the old text back
                // to the source, so Closed sees no change and skips DoOnChange.
                textbox.Text = beginEditValue;
                this.IsOpen = false;
            }
        }

        internal Telerik.Windows.Controls.GridView.GridViewCell Cell
        { 
            get; 
            set; 
        }

        public static void EndEdit()
        {
        }

        public void Select()
        {
            
        }
    }
}
