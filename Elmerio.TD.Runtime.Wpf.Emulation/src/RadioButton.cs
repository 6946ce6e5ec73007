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
    /// <summary>
    /// The radio button the option buttons build on: its access key, and the click and change
    /// hooks the form raises.
    /// </summary>
    public class RadioButton : System.Windows.Controls.RadioButton
    {
        /// <summary>The key that, with Alt, checks the button.</summary>
        public Key Mnemonic { get; set; }

        public string Text
        {
            get { return Utils.GetText(this); }
            set { Utils.SetText(this, value); }
        }

        public System.Drawing.Font Font
        {
            get { return Utils.GetFont(this); }
            set { Utils.SetFont(this, value); }
        }

        public virtual void OnClick(EventArgs e) { }

        /// <summary>Called by the form after a click or key has checked the button.</summary>
        public virtual void OnCheckedChanged(EventArgs arg) { }
    }
}
