namespace Elmerio.TD.Compiler.DOM {
    /// <summary>
    /// For ISALDOM.Analyze.  Defines the type of analysis.
    /// </summary>
    public enum AnalyzeScope {
        /// <summary>
        /// Analyze the structure and properties of the DOM.
        /// </summary>
        Structure,
        /// <summary>
        /// Analyze the code in the DOM.
        /// </summary>
        Code,
        /// <summary>
        /// Analyze the usages of the DOM.
        /// </summary>
        Usage
    }
}
