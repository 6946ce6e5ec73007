/*
 * Reads and writes the in-progress value of a Telerik grid cell through whichever editor is
 * currently editing it. Four editor kinds are handled: TextBox, RadDatePicker, PopupEditor and
 * RadComboBox. EditorValue falls back to the cell's committed Value when there is no editor, the
 * editor is hidden, or its type is not one of these four. SetEditorValue does nothing in those
 * cases, though it does not require the editor to be visible.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;
 
namespace Elmerio.TD.Runtime.Wpf.Emulation.DataGrid
{
  public static class GridCellExtensions
  {
    public static Object EditorValue(this GridViewCell gridCell)
    {
      FrameworkElement element = gridCell.GetEditingElement() as FrameworkElement; 
      if (element != null && element.IsVisible)
      { 
        if (element is TextBox)
          return ((TextBox)element).Text;
        else if (element is RadDatePicker)
          return ((RadDateTimePicker)(element as RadDatePicker)).SelectedDate;
        else if (element is PopupEditor)
          return ((PopupEditor)element).Text;
        else if (element is RadComboBox)
        {
          RadComboBox comboBox = element as RadComboBox;
          // With no item selected, the typed text is returned, so a free-text entry is not lost as
          // null.
          if (comboBox.SelectedIndex != -1)
            return comboBox.SelectedValue;
          else
            return comboBox.Text;
        }
      }
      return gridCell.Value;
    }
 
 
    public static void SetEditorValue(this GridViewCell gridCell, Object value)
    {
      FrameworkElement element = gridCell.GetEditingElement() as FrameworkElement;
      if (element != null)
      {
        if (element is TextBox)
        {              
          TextBox textBox = element as TextBox;
          var text = Convert.ToString(value);
          // The caret is kept where it was, unless it sat at the end. For example, with "ab" and
          // the caret at 2, setting "abcd" moves the caret to 4.
          var position = textBox.SelectionStart;
          if (position == textBox.Text.Length)
            position = text.Length;
          textBox.Text = text;
          textBox.SelectionStart = position;
        }
        else if (element is RadDatePicker)
          ((RadDateTimePicker)(element as RadDatePicker)).SelectedDate = (value == null || value is DBNull) ? (DateTime?)null : Convert.ToDateTime(value);
        else if (element is PopupEditor)
          ((PopupEditor)element).Text = Convert.ToString(value);
        else if (element is RadComboBox)
        {
          RadComboBox comboBox = element as RadComboBox;
          // The value is first matched against the combo's items. If nothing matches,
          // SelectedIndex is -1 and the value is shown as plain text instead.
          comboBox.SelectedValue = value;
          if (comboBox.SelectedIndex == -1)
            comboBox.Text = Convert.ToString(value);
        }
      }
    }
 
  }
}
