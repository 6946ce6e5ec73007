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
    /// <summary>A menu bar; the flags are the Windows menu item flags the runtime passes on.</summary>
    public class Menu : System.Windows.Controls.Menu
    {
        public const uint MF_STRING = 0x0000;
        public const uint MF_SEPARATOR = 0x0800;
    }
}
