/*
 * Defines two DOM nodes for SAL programs: resources and constants. A resource gets its file name
 * through Application.SearchForFile and is loaded by type during Structure analysis. Icon and
 * bitmap loads go into a shared image field, a cursor into its own field, and XAML is only checked
 * as XML. IResourceable.GenerateResource later writes the cached image or cursor to a resource
 * writer, so Analyze with the Structure scope has to run first. A constant's text is resolved
 * once, in Analyze or GetResolvedValue, by parsing it as a constant assignment. Emit then writes
 * its IL field declaration, and EmitInitialization fills native DateTime fields at run time.
 */
using System;
using System.Collections;
using System.Xml;
using System.Xml.Schema;
using System.IO;
using System.Reflection.Emit;
using System.Windows.Forms;
using System.Resources;
using System.Drawing;
using System.Collections.Generic;
using Elmerio.TD.Compiler.Typhoon;

namespace Elmerio.TD.Compiler.DOM
{
    /// <summary>
    /// Resource is a leaf symbol. Its file (or its inline XAML) is checked during analysis, and the
    /// loaded object stays in memory until resource generation.
    /// </summary>
    public class Resource : SALDOMBase, ISALDOM, ISymbol, IResourceable 
    {
        /// <summary>
        /// Enumeration describing the different resource types supported by the SAL language
        /// </summary>
        public enum ResourceType
        {
            /// <summary>
            /// Bitmap image resource
            /// </summary>
            Bitmap = 0,
            /// <summary>
            /// Cursor image resource
            /// </summary>
            Cursor = 1,
            /// <summary>
            /// Icon image resource
            /// </summary>
            Icon = 2,
            /// <summary>
            /// XAML resource
            /// </summary>
            XAML = 3,
            /// <summary>
            /// Brush resource
            /// </summary>
            Brush = 4
        }

        private string mFileName = "";
        /// <summary>
        /// Holds the path from Application.SearchForFile. It stays empty for inline-XAML resources,
        /// because the search only runs when a file name is present.
        /// </summary>
        private string mQualifiedFileName="";
        private string mXaml = "";
        private ISymbol mSideLink;
        /// <summary>
        /// Icons are converted to bitmaps, so icon and bitmap resources share this field and are
        /// written the same way.
        /// </summary>
        private Image mLoadedBitmapIcon = null;
        private Cursor mLoadedCursor = null;
        private ResourceType mResType;

        public string FileName
        {
            get { return mFileName; }
            set { mFileName = value; }
        }

        public ResourceType ResType
        {
            get { return mResType; }
            set { mResType = value; }
        }

        public string Xaml
        {
            get { return mXaml; }
            set { mXaml = value; }
        }
       
        public Resource(ISALDOM parent) : base(parent)
        {
            mIsSymbol = true;
            mType = Datatype.Resource;
        }

        #region Resource Validation
        /// <summary>
        /// Loads the file according to mResType and returns false on failure. errorMsg is only
        /// filled for XAML errors other than a missing file, and Analyze uses an empty message to
        /// choose between not-found and corrupt. Brush has no case, so it returns true without
        /// loading anything.
        /// </summary>
        private bool ValidateFileType(ref string errorMsg)
        {
            switch (mResType)
            {
                case ResourceType.Icon:
                    try
                    {
                        // Icon.ExtractAssociatedIcon takes the icon associated with the file,
                        // which need not be an .ico file itself.
                        Icon iconFile = Icon.ExtractAssociatedIcon(mQualifiedFileName);                        
                        mLoadedBitmapIcon = iconFile.ToBitmap();
                    }
                    catch
                    {
                        return false;
                    }
                    break;
                case ResourceType.Bitmap:
                    try
                    {
                        mLoadedBitmapIcon = Image.FromFile(mQualifiedFileName);

                        // An image that loads in another format, such as PNG, is rejected here
                        // because a Bitmap resource must be BMP data.
                        if (mLoadedBitmapIcon.RawFormat.Guid != System.Drawing.Imaging.ImageFormat.Bmp.Guid)
                            return false;
                    }
                    catch
                    {
                        return false;
                    }
                    break;
                case ResourceType.Cursor:
                    try
                    {
                        mLoadedCursor = new Cursor(mQualifiedFileName);
                    }
                    catch
                    {
                        return false;
                    }
                    break;
                case ResourceType.XAML:
                    try
                    {
                        XmlDocument doc = new XmlDocument();
                        // The document is loaded only to prove the file is well-formed XML, and is
                        // then discarded.
                        doc.Load(mQualifiedFileName);
                    }
                    catch (FileNotFoundException)
                    {
                        // Returns without a message, so Analyze reports this as not-found or
                        // corrupt depending on whether the search changed the path.
                        return false;
                    }
                    catch (Exception ex)
                    {
                        errorMsg = ex.Message;
                        return false;
                    }
                    break;
            }
            return true;
        }
        
        /// <summary>
        /// Checks inline XAML for well-formedness. Before parsing, "x:Key=" becomes "Name=" so that
        /// a key attribute does not fail as an undeclared x prefix when the fragment has no
        /// namespace declaration.
        /// </summary>
        private bool ValidateXaml(ref string errorMsg)
        {
            try
            {
                // load into the xml to check xml validity
                string xamlBrush = mXaml.Replace("x:Key=", "Name=");
                XmlDocument doc = new XmlDocument();
                doc.LoadXml(xamlBrush);
                return true;
            }
            catch (Exception ex)
            {
                errorMsg = ex.Message;
            }
            return false;
        }
        #endregion

        #region Resource Generation
        /// <summary>
        /// Writes only the cached bitmap or icon under the resource name, so ValidateFileType must
        /// have loaded it first.
        /// </summary>
        internal void AddResource(ResourceWriter resWriter)
        {
            resWriter.AddResource(mName, mLoadedBitmapIcon);
        }
        #endregion

        #region Overrides
        public override string ToString()
        {
            return "DOM Resource Object: " + mName;
        }

        /// <summary>
        /// Validation runs only in the Structure pass. Errors go to the error engine rather than being
        /// thrown.
        /// </summary>
        public override void Analyze(AnalyzeScope scope)
        {
            string err = "";

            if (scope == AnalyzeScope.Structure)
            {
                if (mFileName != "")
                {
                    // When the search cannot locate the file, it is assumed to hand back the name
                    // unchanged. The comparison at the not-found check relies on this.
                    mQualifiedFileName = Application.SearchForFile(mFileName);
                    bool res = ValidateFileType(ref err);
                    if (!res)
                    {
                        if (err != "")
                        {
                            CompilationContext.ErrorEngine.Add(ErrorPhase.Analysis, ErrorCode.ResourceCorruptLoad, ErrorSeverity.Error, mhItem, err);
                        }
                        else
                        {
                            // For example, if "logo.bmp" is not located, the qualified name equals
                            // the file name and ResourceNotFound is reported. If it is found
                            // elsewhere but fails to load, ResourceCorruptLoad is reported with
                            // the file name.
                            if (mQualifiedFileName == mFileName)
                                CompilationContext.ErrorEngine.Add(ErrorPhase.Analysis, ErrorCode.ResourceNotFound, ErrorSeverity.Error, mhItem, mFileName);
                            else
                                CompilationContext.ErrorEngine.Add(ErrorPhase.Analysis, ErrorCode.ResourceCorruptLoad, ErrorSeverity.Error, mhItem, mFileName);
                        }
                    }
                }
                else
                {
                    // Inline XAML is only validated when no file name is set. A file name takes
                    // precedence.
                    if (mXaml != "")
                    {
                        if (!ValidateXaml(ref err))
                        {
                            CompilationContext.ErrorEngine.Add(ErrorPhase.Analysis, ErrorCode.XmlError, ErrorSeverity.Error, mhItem, err);
                        }
                    }
                }
            }
        }

        public override void MarkDirty()
        {
            base.MarkDirty();
        }

        /// <summary>
        /// Counts as a single item regardless of includeCode.
        /// </summary>
        public override int Size(bool includeCode)
        {
            return 1;
        }
        #endregion

        #region ISymbol Implementation
        /// <summary>
        /// These ISymbol members make a resource a leaf: it has no class, parent, children or
        /// inheritance, and every lookup through it finds nothing.
        /// </summary>
        public ISymbol ClassSymbol
        {
            get { return null; }
        }

        public Datatype DataType
        {
            get { return mType; }
        }

        public bool DerivesFrom(ISymbol obj)
        {
            return false;
        }

        public bool DerivesFromIndirect(ISymbol obj, ref List<ISymbol> delegateSymbols)
        {
            return false;
        }

        public void FindAllInheritedItems(string name, bool includeCurrent, FoundSymbolInfoList foundItems, IList<string> delegateScopeShifts)
        {
        }

        public bool FindItem(string itemName, ref string newReference, ref ISymbol foundItem, ScopeSwitchList scopeList, bool searchParent)
        {
            return false;
        }

        public SALContext GetContext()
        {
            return new SALContext(mName);
        }

        public string GetResolvedValue()
        {
            return "";
        }

        public bool GetChild(string name, ref ISymbol child)
        {
            return false;
        }

        public bool IsGlobalSymbol
        {
            get { return false; }
        }

        public void LoadArgInfo(ArgInfoList argInfo)
        {
        }

        public override void LoadClassLinks()
        {
        }

        public ISymbol ParentSymbol
        {
            get { return null; }
        }

        public ISymbol SideLink
        {
            get { return mSideLink; }
            set { mSideLink = value; }
        }

        public string SymbolName
        {
            get { return mName; }
        }

        public SymbolType SymbolType
        {
            get { return SymbolType.Resource; }
        }

        bool IResourceable.HasResource
        {
            get { return true; }
        }

        void IResourceable.EnumerateResources(List<string> resList)
        {
            // Adds the searched path, which is still empty for a resource defined only by inline
            // XAML.
            resList.Add(mQualifiedFileName);
        }

        /// <summary>
        /// Only cursors, bitmaps and icons produce output. XAML and Brush resources write nothing
        /// and leave resFileCreated unchanged.
        /// </summary>
        void IResourceable.GenerateResource(IResourceWriter resWriter, ref bool resFileCreated)
        {
            if (mResType == ResourceType.Cursor)
            {
                resWriter.AddResource(mName, mLoadedCursor);
                resFileCreated = true;
            }
            else if (mResType == ResourceType.Bitmap || mResType == ResourceType.Icon)
            {
                resWriter.AddResource(mName, mLoadedBitmapIcon);
                mLoadedBitmapIcon = null; //Free this memory ASAP
                resFileCreated = true;
            }
        }
        #endregion
        
    }

    /// <summary>
    /// Represents a user/defined system constant
    /// </summary>
    public class Constant : SALDOMBase, ISALDOM, ISymbol
    {
        /// <summary>
        /// Cleared whenever Value is assigned and set after a successful resolution, so the parse
        /// runs once per assigned value.
        /// </summary>
        private bool mbIsResolved = false;
        private bool mbIsSystem = false;
        private string mValue = "";
        private ISymbol mSideLink;
        private bool mIsEnum = false;

        public bool IsEnum
        {
            get { return mIsEnum; }
            set 
            { 
                // Setting true removes the symbol flag, but setting false does not restore it.
                mIsEnum = value;
                if (value)
                    mIsSymbol = false;
            }
        }
        
        public bool IsSystem
        {
           get { return mbIsSystem; }
           set { mbIsSystem = value; }
        }
        
        public string Value
        {
            get { return mValue; }
            set
            {
                // A native type whose text is a null literal is switched to the non-native type.
                // For example, DecimalNative with " NUMBER_Null " becomes Decimal after trimming,
                // so Emit no longer writes it as a float64 literal.
                mbIsResolved = false;
                mValue = value;
                if (mType == Datatype.DecimalNative && mValue.Trim() == "NUMBER_Null")
                    mType = Datatype.Decimal;
                else if (mType == Datatype.DateNative && mValue.Trim() == "DATETIME_Null")
                    mType = Datatype.Date;
            }
        }

        public Constant(ISALDOM parent)
            : base(parent)
        {
            mIsSymbol = true;
        }

        /// <summary>
        /// Replaces mValue with its resolved constant form. A parse failure is logged with Abort
        /// severity and leaves mbIsResolved false, so a later GetResolvedValue parses and reports
        /// again.
        /// </summary>
        private void ResolveConstantValue()
        {
            Statement assignStatement = new Statement();
            Parser p = new Parser();

            // This will set our state expression to contain the statement for the temp variable initialization
            // so we can get it resolved to the code generation. 
            try
            {
                assignStatement.Parse(StatementType.ConstantAssign, mValue, p, null);
            }
            catch
            {
                CompilationContext.ErrorEngine.Add(new ErrorItem(ErrorCode.BadConstantInitialization,
                    ErrorSeverity.Abort, mhItem, ""));
                return;
            }
            // Resolution uses the current mType, so the type must be set before analysis.
            mValue = assignStatement.StateExpression.ResolveConstant(mType, mhItem);
            // String values are emitted inside a quoted IL literal. Their line breaks become the
            // four characters \r\n, so "A", newline, "B" becomes A\r\nB on one line.
            if (mType == Datatype.String)
            {
                mValue = mValue.Replace(Environment.NewLine, "\\r\\n");
            }
            else
            {
                // Other types keep the value on one line by turning each line break into a space.
                mValue = mValue.Replace(Environment.NewLine, " ");
            }

            mbIsResolved = true;
        }

        /// <summary>
        /// Only DateNative constants need run-time code. The value is parsed with DateTime.Parse in
        /// the current culture. Year, month and day are pushed, a DateTime is built, and the result
        /// is stored into the static field that Emit declared on the global class. Any time of day
        /// is dropped.
        /// </summary>
        internal void EmitInitialization()
        {
            if (mType == Datatype.DateNative)
            {
                try
                {
                    DateTime nativeDate = DateTime.Parse(mValue);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4, nativeDate.Year.ToString(), mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4, nativeDate.Month.ToString(), mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4, nativeDate.Day.ToString(), mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void [mscorlib]System.DateTime::.ctor(int32, int32, int32)", mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stsfld, "valuetype [mscorlib]System.DateTime " + Application.Namespace + "." + CompilationContext.SalGlobalClass +  "::" + Utils.GetILSafeValue(mName), mhItem);
                }
                catch
                {
                    // An unparseable date is reported with Error severity, and no code is emitted
                    // for this field.
                    CompilationContext.ErrorEngine.Add(new ErrorItem(ErrorCode.BadConstantInitialization,
                        ErrorSeverity.Error, mhItem, ""));
                }
            }
        }

        protected override bool IsValidChild(ISALDOM newChild)
        {
            // Constants accept no child nodes.
            return false;
        }

        internal override void Save(StreamWriter saveFile)
        {
            // Wraps any children in a Constant element named after the constant.
            saveFile.WriteLine("<Constant name=\"" + mName + "\">");
            foreach (SALDOMBase child in mChildren)
                child.Save(saveFile);
            saveFile.WriteLine("</Constant>");
        }

        public override string ToString()
        {
            if (mIsEnum)
                return "Enum member DOM object: " + mName;
            return "Constant DOM object: " + mName;
        }

        /// <summary>
        /// Resolution is skipped when GetResolvedValue has already resolved the current value.
        /// </summary>
        public override void Analyze(AnalyzeScope scope)
        {
            if (scope == AnalyzeScope.Structure)
            {
                if (!mbIsResolved)
                    ResolveConstantValue();
            }
        }

        /// <summary>
        /// String, DecimalNative and Boolean values become literal fields with the value baked in.
        /// DateNative and Date get plain static fields that need run-time initialization. Any other
        /// type produces no declaration here.
        /// </summary>
        public override void Emit()
        {
            string safeName = Utils.GetILSafeValue(mName);
            if (mType == Datatype.String)
                CompilationContext.EmitEngine.Add("  .field public static literal string " + safeName + " = \"" + mValue + "\"");
            else if (mType == Datatype.DecimalNative)
                CompilationContext.EmitEngine.Add("  .field public static literal float64 " + safeName + " = float64(" + mValue + ")");
            else if (mType == Datatype.DateNative)
            {
                CompilationContext.EmitEngine.Add("  .field public static valuetype [mscorlib]System.DateTime " + safeName);
            }
            else if (mType == Datatype.Date)
            {
                //Add the DATERec code
                CompilationContext.EmitEngine.Add("  .field public static " + Datatype.Date.ToILString("", true) + " " + safeName);
            }
            else if (mType == Datatype.Boolean)
            {
                // Only the exact text "0" is false. Any other resolved value, such as "1" or "-1",
                // gives true.
                if (mValue == "0")
                    CompilationContext.EmitEngine.Add("  .field public static literal bool " + safeName + " = bool(false)");
                else
                    CompilationContext.EmitEngine.Add("  .field public static literal bool " + safeName + " = bool(true)");
            }
        }

        public override void MarkDirty()
        {
            base.MarkDirty();
            // Drops the side link along with the base class's dirty handling.
            mSideLink = null;
        }

        /// <summary>
        /// Counts as a single item regardless of includeCode.
        /// </summary>
        public override int Size(bool includeCode)
        {
            return 1;
        }

        #region ISymbol Implementation
        public ISymbol ClassSymbol
        {
            get { return null; }
        }

        public Datatype DataType
        {
            get { return mType; }
        }

        public bool DerivesFrom(ISymbol obj)
        {
            return false;
        }

        public bool DerivesFromIndirect(ISymbol obj, ref List<ISymbol> delegateSymbols)
        {
            return false;
        }

        public void FindAllInheritedItems(string name, bool includeCurrent, FoundSymbolInfoList foundItems, IList<string> delegateScopeShifts)
        {
        }

        public bool FindItem(string itemName, ref string newReference, ref ISymbol foundItem, ScopeSwitchList scopeList, bool searchParent)
        {
            return false;
        }

        public SALContext GetContext()
        {
            return new SALContext(mName);
        }

        /// <summary>
        /// Resolves on demand, so a caller that reads a constant before Structure analysis still
        /// gets the resolved text. If parsing fails, the unresolved text is returned.
        /// </summary>
        public string GetResolvedValue()
        {
            if (!mbIsResolved)
                ResolveConstantValue();

            return mValue;
        }

        public bool GetChild(string name, ref ISymbol child)
        {
            return false;
        }

        public bool IsGlobalSymbol
        {
            // Unlike resources, constants report themselves as global symbols.
            get { return true; }
        }

        public void LoadArgInfo(ArgInfoList argInfo)
        {
        }

        public override void LoadClassLinks()
        {
        }

        public ISymbol ParentSymbol
        {
            get { return null; }
        }

        public ISymbol SideLink
        {
            get { return mSideLink; }
            set { mSideLink = value; }
        }

        public string SymbolName
        {
            get { return mName; }
        }

        public SymbolType SymbolType
        {
            get { return SymbolType.Constant; }
        }
        #endregion
    }
}
