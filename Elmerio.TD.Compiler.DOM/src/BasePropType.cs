namespace Elmerio.TD.Compiler.DOM {
    /// <summary>
    /// The data type classification of the property.
    /// </summary>
    public enum BasePropType {
        /// <summary>
        /// The order matters only to code that casts or stores these values, since none have
        /// explicit numbers.
        /// </summary>
        NumberProp,StringProp,FontProp,SizeProp,ColorProp,
        BooleanProp,ListProp,ImageProp,Brush
    }
}
