using System.Runtime.CompilerServices;

// The tests read back the Win32 resource file through the DOM's own reader.
[assembly: InternalsVisibleTo("Elmerio.TD.Compiler.DOM.Tests")]
