namespace Elmerio.TD.Compiler.DOM {
    /// <summary>
    /// The value assigned to Access_Level properties
    /// </summary>
    public enum AccessLevel {
        /// <summary>
        /// Access is available to all users
        /// </summary>
        PublicAccess=0,
        /// <summary>
        /// Access is available to only authenticated users within the corporation.
        /// </summary>
        InternalAccess
    }
}
