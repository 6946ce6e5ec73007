using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Resources;

namespace Elmerio.TD.Common
{
    /// <summary>
    /// The named resources of a compiled program (strings, images, icons), kept in
    /// "named_resources.resources": embedded in one of the program's assemblies or as a file beside
    /// the program.
    /// </summary>
    public static class NamedResourceManager
    {
        private const string ResourceFileName = "named_resources.resources";
        private static List<ResourceSet> sets;

        /// <summary>The resource under the name, or null when no set holds it.</summary>
        public static object GetNamedResource(string name)
        {
            if (string.IsNullOrEmpty(name))
                return null;
            foreach (ResourceSet set in Sets)
            {
                object value = set.GetObject(name, true);
                if (value != null)
                    return value;
            }
            return null;
        }

        private static List<ResourceSet> Sets
        {
            get
            {
                if (sets == null)
                {
                    var found = new List<ResourceSet>();
                    foreach (Assembly asm in AppDomain.CurrentDomain.GetAssemblies())
                    {
                        if (asm.IsDynamic)
                            continue;
                        foreach (string res in asm.GetManifestResourceNames())
                        {
                            if (res.EndsWith(ResourceFileName, StringComparison.OrdinalIgnoreCase))
                                found.Add(new ResourceSet(asm.GetManifestResourceStream(res)));
                        }
                    }
                    string file = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ResourceFileName);
                    if (File.Exists(file))
                        found.Add(new ResourceSet(file));
                    sets = found;
                }
                return sets;
            }
        }
    }
}
