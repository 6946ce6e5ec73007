/*
 * Declares the status bar DOM node, which only forwards an optional parent to GUIBase.
 */
using Elmerio.TD.Compiler.Typhoon;

namespace Elmerio.TD.Compiler.DOM
{
    public class Statusbar : GUIBase, ISALDOM
    {
        public Statusbar()
        {
        }

        public Statusbar(ISALDOM parent)
            : base(parent)
        {
        }
    }
}
