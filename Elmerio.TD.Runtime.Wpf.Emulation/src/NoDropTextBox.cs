/*
 * A TextBox that discards dropped text, ignores exceptions from base mouse-move handling, and
 * skips IsMouseOver change handling while read-only or transparent.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Threading;

namespace Elmerio.TD.Runtime.Wpf.Emulation
  {
  public class NoDropTextBox : TextBox
    {
    public NoDropTextBox(): base()
      {
      Application.InitializeStyle(this);
      IsTransparent = false;
      }

    protected override void OnDrop(System.Windows.DragEventArgs e)
      {
      var text = Text;
      base.OnDrop(e);
      // Restoring the text captured before the base drop handling undoes whatever the drop
      // inserted.
      Text = text; 
      }

    protected override void OnMouseMove(System.Windows.Input.MouseEventArgs e)
      {
      try
        {
        base.OnMouseMove(e);
        }
      catch { }
      }

    protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
      {
      if(e.Property == IsMouseOverProperty)
        {
        // Returning early keeps the base class from reacting to hover changes.
        if(IsReadOnly || IsTransparent) return;
        }
      base.OnPropertyChanged(e);
      }

    internal bool IsTransparent { get; set; }
    }
  }
