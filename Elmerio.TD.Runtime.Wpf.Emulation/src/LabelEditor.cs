/*
 * Turns a borderless, read-only TextBox inside a list row into an in-place label editor. The
 * static activeEditor/activeItem pair records the single active editor; the IsEditable change
 * callback sets it on entering edit mode and clears it on leaving. StartEditing commits any other
 * active editor first and proceeds only if that commit went through, then sets the row item's
 * IsEditable when the list allows label edits. StopEditing asks the list to validate and then
 * commits, or refocuses on cancel; CancelEditing restores the saved text without validation.
 * Losing focus commits, and Enter or Escape commit or cancel only when the editor is not inside a
 * Form.
 */
using System;
using System.Drawing;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Input;
using System.Windows.Interop;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
	public class LabelEditor : TextBox
	{
		public static DependencyProperty IsEditableProperty;
        public static DependencyProperty UseNaturalWidthProperty;

		/// <summary>
		/// Added to the measured text width in natural-width mode, and used alone as the width when
		/// the text is empty.
		/// </summary>
		private const double PADDING = 20;
		private System.Windows.Media.Brush borderBrush, foregroundBrush, roForegroundBrush;
		private string oldValue;
		/// <summary>
		/// Shared by all instances, so at most one editor across the application is tracked as
		/// active.
		/// </summary>
		private static ListViewItem activeItem;
		private static LabelEditor activeEditor;
		
		static LabelEditor()
		{
			IsEditableProperty = DependencyProperty.Register("IsEditable",
                                                             typeof(bool),
                                                             typeof(LabelEditor),
                                                             new FrameworkPropertyMetadata(false, FrameworkPropertyMetadataOptions.AffectsRender, new PropertyChangedCallback(PropertyChanged)));

            UseNaturalWidthProperty = DependencyProperty.Register("UseNaturalWidth",
                                                                  typeof(bool),
                                                                  typeof(LabelEditor),
                                                                  new FrameworkPropertyMetadata(false, FrameworkPropertyMetadataOptions.AffectsRender));


		}

		public LabelEditor()
		{
			this.BorderThickness = new Thickness(0);
			this.IsReadOnly = true;
			
			// FindResource throws if SolidBorderBrush is missing, while the two TryFindResource
			// lookups just leave their brush null and the default foreground is kept.
			borderBrush = FindResource("SolidBorderBrush") as System.Windows.Media.Brush;
			roForegroundBrush = TryFindResource("TextBrush") as System.Windows.Media.Brush;
			foregroundBrush = TryFindResource("ControlBackgroundBrush") as System.Windows.Media.Brush;
			// Not focusable while read-only, so the box cannot take keyboard focus until edit mode
			// turns it on.
			Focusable = false;
			this.Cursor = Cursors.Arrow;
			
			if (roForegroundBrush != null) {
				Foreground = roForegroundBrush;
			}
			Application.InitializeStyle(this);
		}

		public bool IsEditable
		{
			get
			{
				return (bool)GetValue(IsEditableProperty);
			}

			set
			{
				SetValue(IsEditableProperty, value);
			}
		}

        public bool UseNaturalWidth
        {
            get
            {
                return (bool)GetValue(UseNaturalWidthProperty);
            }
            set
            {
                SetValue(UseNaturalWidthProperty, value);
            }
        }

		internal static void CancelEditing() 
		{
			if (activeEditor!=null) {
				// Restores the text saved when editing began and clears the row's editable flag
				// before dropping the active references; no validation is raised.
				activeEditor.Text = activeEditor.oldValue;
				activeItem.IsEditable = false;
				activeEditor = null;
				activeItem = null;
			}
		}

		private static void PropertyChanged(DependencyObject obj, DependencyPropertyChangedEventArgs arg)
		{
			LabelEditor editor = obj as LabelEditor;
			
			if (arg.Property == IsEditableProperty) {
				if (editor.IsEditable) {
                    // The editor must be inside a WPF ListViewItem whose Content is the emulated
                    // item; that item becomes the active item.
                    System.Windows.Controls.ListViewItem lvitem = Form.GetAncestorOfType(editor, typeof(System.Windows.Controls.ListViewItem)) as System.Windows.Controls.ListViewItem;
					ListViewItem item = lvitem.Content as ListViewItem;
					editor.IsReadOnly = false;
					editor.BorderBrush = editor.borderBrush;
					editor.BorderThickness = new Thickness(1);
					editor.Focusable = true;
					// This saved text is what CancelEditing restores and what StopEditing reports
					// as the old value.
					editor.oldValue = editor.Text;
					editor.Cursor = Cursors.IBeam;
					activeEditor = editor;
					activeItem = item;
					if (editor.foregroundBrush!=null) {
						editor.Foreground = editor.foregroundBrush;
					}
					editor.Focus();
					// Selecting all means the first keystroke replaces the whole label.
					editor.SelectAll();
				} else {
					editor.BorderBrush = null;
					editor.BorderThickness = new Thickness(0);
					editor.IsReadOnly = true;
					editor.Focusable = false;
					editor.Cursor = Cursors.Arrow;
					activeEditor = null;
					activeItem = null;
					if (editor.roForegroundBrush!=null) {
						editor.Foreground = editor.roForegroundBrush;
					}
				}
			}
		}

		protected override void OnLostFocus(RoutedEventArgs arg)
		{
			base.OnLostFocus (arg);
			// Only the active editor commits on focus loss; if validation cancels, StopEditing
			// puts focus back on it.
			if (this == activeEditor) {
				StopEditing();
			}
		}

		protected override void OnPreviewKeyDown(System.Windows.Input.KeyEventArgs arg)
		{
			// Inside a Form, Enter and Escape get no special handling here; outside one, Enter
			// commits and Escape cancels.
			Form parent = Form.FindForm(this);
			base.OnPreviewKeyDown (arg);
			if (parent==null) {
				if (arg.Key==Key.Return) {
					StopEditing();
				} else if (arg.Key==Key.Escape) {
					CancelEditing();
				}
			}
		}

		internal void StartEditing()
		{
			System.Windows.Controls.ListViewItem lvitem = Form.GetAncestorOfType(this, typeof(System.Windows.Controls.ListViewItem)) as System.Windows.Controls.ListViewItem;
			ListViewItem item = lvitem.Content as ListViewItem;
			ListView list = item.ListView;
			

			// Any other active editor is committed first; if its validation was cancelled it stays
			// active and this start is abandoned.
			if (activeEditor!=null && activeEditor!=this) {
				StopEditing();
				if (activeEditor!=null) {
					return;
				}
			}
			// The list's LabelEdit setting gates whether editing starts at all.
			if (list.LabelEdit) {
				item.IsEditable = true;
			}

		}
		
		internal static void StopEditing()
		{
			if (activeEditor!=null) {
				ListView list = activeItem.ListView;
				// oldValue is the text captured when edit mode began and newValue the current
				// text, so the handler can compare them.
				EditEventArgs arg = new EditEventArgs(activeEditor.oldValue, activeEditor.Text);
				list.OnValidatingEdit(arg);
				if (!arg.cancelled) {
					activeItem.IsEditable = false;
					activeEditor = null;
					activeItem = null;
					// After a successful commit the list is re-sorted when it is sorted by this
					// label text.
					if (list.IsSortedByEditor) {
						list.Sort();
					}
				} else {
					// A cancelled edit keeps this editor and row active and returns focus to it.
					activeEditor.Focus();
				}
			}
			
		}

        protected override void OnTextChanged(System.Windows.Controls.TextChangedEventArgs e)
        {
            base.OnTextChanged(e);

            if (UseNaturalWidth)
            {
                // Worked example: glyphs spanning x=2 to x=50 give 50 - 2 + 20 = 68; empty text
                // gives 20; if either rectangle is empty, as it can be before layout, the width
                // stays unchanged.
                if (Text.Length == 0)
                {
                    Width = PADDING;
                }
                else
                {
                    Rect firstRect = GetRectFromCharacterIndex(0);
                    Rect lastRect = GetRectFromCharacterIndex(Text.Length - 1, true);

                    if (!firstRect.IsEmpty && !lastRect.IsEmpty)
                    {
                        Width = lastRect.Right - firstRect.Left + PADDING;
                    }
                }
            }
        }
        protected override void OnInitialized(System.EventArgs e)
        {
            base.OnInitialized(e);
        }
        protected override void OnMouseDown(MouseButtonEventArgs e)
        {
            base.OnMouseDown(e);
        }
        protected override void OnPreviewMouseDown(MouseButtonEventArgs e)
        {
            base.OnPreviewMouseDown(e);
        }
	}

}
