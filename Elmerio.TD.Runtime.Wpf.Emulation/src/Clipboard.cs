/*
 * Puts values on the WPF clipboard by their runtime type: strings as text, WPF data objects as
 * given, and any other object wrapped in a new DataObject; reads pass straight through.
 */
using W = System.Windows;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
     public class Clipboard
    {
        public static void SetDataObject(object obj)
        {
            if (obj is string)
                W.Clipboard.SetText(obj as string);
            else if (obj is W.IDataObject)
                W.Clipboard.SetDataObject(obj as W.IDataObject);
            else
                W.Clipboard.SetDataObject(new W.DataObject(obj));
        }

        public static W.IDataObject GetDataObject()
        {
            return W.Clipboard.GetDataObject();
        }
    }
}
