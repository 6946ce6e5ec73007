/*
 * Serves named texts from the assembly's embedded resource table through one lazily created
 * ResourceManager; each property fetches its string by key on every access, so only the manager
 * itself is kept between calls.
 */
using System.Resources;

namespace Elmerio.TD.Compiler.DOM
{
    /// <summary>
    /// The DOM's embedded texts (Resources.resx): the property tables, the WPF application
    /// templates and the IL templates of the value type switching classes.
    /// </summary>
    internal static class Resources
    {
        private static ResourceManager resourceMan;

        internal static ResourceManager ResourceManager
        {
            get
            {
                // The manager is built on first access and reused for all later lookups; its base
                // name must match the embedded resource's full name, otherwise GetString throws
                // MissingManifestResourceException.
                if (resourceMan == null)
                    resourceMan = new ResourceManager("Elmerio.TD.Compiler.DOM.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        internal static string App_manifest
        {
            // GetString looks up the key for the current UI culture and returns null when the key
            // is absent, so each property's key must match its entry exactly.
            get { return ResourceManager.GetString("App_manifest"); }
        }

        internal static string App_xaml
        {
            get { return ResourceManager.GetString("App_xaml"); }
        }

        internal static string Property_Defaults
        {
            get { return ResourceManager.GetString("Property_Defaults"); }
        }

        internal static string Property_xref
        {
            get { return ResourceManager.GetString("Property_xref"); }
        }

        internal static string Valuetype_Switch_ToDateTime
        {
            get { return ResourceManager.GetString("Valuetype_Switch_ToDateTime"); }
        }

        internal static string Valuetype_Switch_ToDecimal
        {
            get { return ResourceManager.GetString("Valuetype_Switch_ToDecimal"); }
        }

        internal static string Valuetype_Switch_ToString
        {
            get { return ResourceManager.GetString("Valuetype_Switch_ToString"); }
        }

        internal static string Window_MainXaml
        {
            get { return ResourceManager.GetString("Window_MainXaml"); }
        }

        internal static string Window_MainXamlXBAP
        {
            get { return ResourceManager.GetString("Window_MainXamlXBAP"); }
        }
    }
}
