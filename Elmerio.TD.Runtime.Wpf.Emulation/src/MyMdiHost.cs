/*
 * A class handler marks WindowControl.Closed events handled unless their source is a
 * DockingWindow, which stops them from routing beyond this MDI host.
 */
using ActiproSoftware.Windows.Controls.Docking;
using System.Windows;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
  public class MyMdiHost : StandardMdiHost
  {
    static MyMdiHost()
    {
      EventManager.RegisterClassHandler(typeof(MyMdiHost),
        WindowControl.ClosedEvent, (RoutedEventHandler)OnClosedEvent);
    }

    private static void OnClosedEvent(object sender, RoutedEventArgs e)
    {
      if (!(e.Source is DockingWindow)) e.Handled = true;
    }
  }
}
