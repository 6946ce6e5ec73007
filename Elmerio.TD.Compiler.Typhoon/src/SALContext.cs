namespace Elmerio.TD.Compiler.Typhoon
{
    /// <summary>
    /// Where a symbol sits in the outline (its name and the class, form, MDI, control, column or
    /// function around it), and the hash that places symbol names in SALSymbolTable's buckets.
    /// </summary>
    public class SALContext
    {
        /// <summary>
        /// Number of buckets of the symbol table; Hash gives indices below it.
        /// </summary>
        public static int HashLimit = 1;

        public SALContext(string name)
        {
            Name = name;
        }

        public string Name { get; private set; }
        public string Class { get; set; }
        public string Column { get; set; }
        public string Control { get; set; }
        public string Form { get; set; }
        public string Function { get; set; }
        public string MDI { get; set; }

        /// <summary>
        /// Case-sensitive, like the name comparisons of the table.
        /// </summary>
        public static int Hash(string name)
        {
            uint hash = 5381;
            foreach (char c in name)
            {
                hash = unchecked(hash * 33 + c);
            }
            return (int)(hash % (uint)HashLimit);
        }
    }
}
