/*
 * Groups compile targets into DLL and GUI kinds through two extension predicates, and holds the
 * option flags that steer a compilation, with XAML emission switched on by default.
 */
namespace Elmerio.TD.Compiler.Typhoon
{
    public static class CompileTargetExtension
    {
        /// <summary>
        /// True only for Dynalib, Library and WebService; every other target, WPF included, yields
        /// false.
        /// </summary>
        public static bool IsDllType(this CompileTarget cTarget)
        {
            return (cTarget == CompileTarget.Dynalib ||
                    cTarget == CompileTarget.Library ||
                    cTarget == CompileTarget.WebService);
        }

        /// <summary>
        /// Dynalib counts as both a DLL and a GUI type.
        /// </summary>
        public static bool IsGUIType(this CompileTarget cTarget)
        {
            return (cTarget == CompileTarget.WPF ||
                    cTarget == CompileTarget.Dynalib);
        }
    }


    public class CompilerSettings
    {
        public CompilerSettings()
        {
            // All other settings keep their defaults (false, or null for TargetExeName) until set.
            EmitXaml = true;
        }

        // If we want to produce debug symbols, and detailed error info
        public bool Debug { get; set; }
        public bool FullyQualifiedExternalRefs { get; set; }

        public bool EmitXaml { get; set; }

        public string TargetExeName { get; set; }

        public bool EmitExtWndsAsNoOp { get; set; }
    }
}
