/*
 * An Expander that uses the navigation bar's expander style resource, when found, and exposes its
 * header as a string Title; NavigationPane treats each one as a group header.
 */
using ActiproSoftware.Windows.Controls.Navigation;
using ActiproSoftware.Windows.Controls.Navigation.Themes;
using System.Windows;
using System.Windows.Controls;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    public class GroupSeparator : System.Windows.Controls.Expander
    {
        public GroupSeparator()
        {
            Style = System.Windows.Application.Current.TryFindResource(NavigationBarCommonDictionary.ExpanderStyleKey) as Style;
        }

        public string Title
        {
            // Yields null when Header holds something other than a string.
            get { return Header as string; }
            set { Header = value; }
        }
    }
}
