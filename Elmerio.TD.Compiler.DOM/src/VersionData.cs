namespace Elmerio.TD.Compiler.DOM {
    /// <summary>
    /// structure defines exe resource header for version tracking
    /// </summary>
    internal struct VersionData
    {
        /// <summary>
        /// Each field is commented with the version resource key it is written under, such as
        /// CompanyName, so a mistake in one comment moves data to the wrong key.
        /// </summary>
        internal string companyName;        //CompanyName
        internal string productName;        //ProductName
        internal string description;        //FileDescription
        internal string fileVersion;        //FileVersion
        internal string productVersion;     //ProductVersion
        internal string internalName;       //InternalName
        /// <summary>
        /// Written under OriginalFilename, which is spelled differently from the field name.
        /// </summary>
        internal string originalName;       //OriginalFilename
        internal string legalCopyright;     //LegalCopyright
        internal string legalTrademark;     //LegalTrademark
    }
}
