using System.Resources;

namespace Elmerio.TD.Compiler.Typhoon
{
    /// <summary>
    /// The compiler's embedded texts (Resources.resx): the error table, the runtime symbol table,
    /// the symbol import schema and the valid message list.
    /// </summary>
    internal static class Resources
    {
        private static ResourceManager resourceMan;

        internal static ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                    resourceMan = new ResourceManager("Elmerio.TD.Compiler.Typhoon.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        internal static string error_messages
        {
            get { return ResourceManager.GetString("error_messages"); }
        }

        internal static string sal_fcn_lookup
        {
            get { return ResourceManager.GetString("sal_fcn_lookup"); }
        }

        internal static string SymbolImportSchema
        {
            get { return ResourceManager.GetString("SymbolImportSchema"); }
        }

        internal static string valid_sal_messages
        {
            get { return ResourceManager.GetString("valid_sal_messages"); }
        }
    }
}
