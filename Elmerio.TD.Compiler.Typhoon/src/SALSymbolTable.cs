/*
 * Stores compiler symbols in a fixed-size array of buckets, each a chain linked through
 * ISymbol.SideLink, and imports symbol descriptions from XML that is checked against an embedded
 * schema. Static state, shared by every instance, holds the compiled schema, its validation
 * messages, the imported classes, forms and enumerations, and the names already imported.
 * Initialize must come first: it resets that state, imports the core symbols and sizes the table.
 * ImportSymbolsFromIncludes can then be called any number of times, followed by
 * LoadExternalSymbols, which hands the imported descriptions to this table. AddItem and the Find
 * methods index the array directly with SALContext.Hash of the symbol name.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using System.Xml.Schema;
using System.Collections;
using System.Reflection;
using System.Resources;

namespace Elmerio.TD.Compiler.Typhoon
{
    /// <summary>
    /// A hash table implementation used to house symbols used in this language. This allows quick
    /// lookup of symbol names to bring back functions, classes and other variables.
    /// </summary>
    public class SALSymbolTable
    {
        /// <summary>
        /// Each slot holds the first symbol of its chain, and later symbols with the same hash hang
        /// off SideLink in insertion order.
        /// </summary>
        ISymbol[] mTable;
        /// <summary>
        /// Set in Initialize to the array length and published as SALContext.HashLimit.
        /// </summary>
        int mTableSize;
        /// <summary>
        /// Incremented once for each insertion into a bucket that already held a symbol.
        /// </summary>
        int mNumCollisions;
        int mNumItems;
        /// <summary>
        /// Chain position of the deepest insertion so far, with the head counted as 1.
        /// </summary>
        int mMaxSideDepth;
        /// <summary>
        /// These statics are shared by every instance and reset by each Initialize, so a second
        /// table's Initialize drops the classes, forms and enumerations imported for the first.
        /// </summary>
        static IList<ExternalClass> mExternalClasses;
        static IList<ExternalForm> mExternalForms;
        static IList<ExternalEnumeration> mExternalEnums;
        static XmlSchemaSet mSymbolImportSchemaSet;
        /// <summary>
        /// Filled by SchemaValidationHandler; replaced before each validation pass and read right
        /// after it.
        /// </summary>
        static List<String> mSchemaErrors;
        /// <summary>
        /// dataName values already imported; a name is skipped the second time even if its content
        /// differs.
        /// </summary>
        static HashSet<string> mImportedSymFiles;

        /// <summary>
        /// Runs once before the type is first used; a bad embedded schema raises
        /// SymbolImportException here, which callers receive wrapped in
        /// TypeInitializationException.
        /// </summary>
        static SALSymbolTable()
        {
            PrepareSymbolImportSchema();
        }

        static void PrepareSymbolImportSchema()
        {
            mSymbolImportSchemaSet = new XmlSchemaSet();
            ValidationEventHandler eventHandler = new ValidationEventHandler(SchemaValidationHandler);

            XmlReader xReader = XmlReader.Create(new StringReader(Resources.SymbolImportSchema));
            mSchemaErrors = new List<string>();
            
            // Schema problems reach mSchemaErrors through the handler instead of being thrown, so
            // the count is checked after reading and again after compiling; a warning alone also
            // stops the load.
            XmlSchema schema = XmlSchema.Read(xReader, eventHandler);
            if(mSchemaErrors.Count > 0)
            {
                throw new SymbolImportException("Error occurred validating symbol import schema: " + mSchemaErrors[0]);
            }
            mSymbolImportSchemaSet.Add(schema);
            mSymbolImportSchemaSet.Compile();
            if (mSchemaErrors.Count > 0)
            {
                throw new SymbolImportException("Error occurred compiling symbol import schema: " + mSchemaErrors[0]);
            }
        }

        #region Properties

        public int Size
        {
            get { return this.mNumItems; }
        }

        public int BucketSize
        {
            get { return this.mTable.Length; }
        }

        public int EmptyBuckets
        {
            get
            {
                int ret = 0;
                foreach (ISymbol symLink in this.mTable)
                {
                    if (symLink == null)
                    {
                        ret++;
                    }
                }
                return ret;
            }
        }

        public int NumCollisions
        {
            get { return this.mNumCollisions; }
        }

        public int MaxSideDepth
        {
            get { return this.mMaxSideDepth; }
        }

        /// <summary>
        /// Counts only the symbols after each chain head and divides by the number of non-empty
        /// buckets: chains of 1 and 3 symbols give (0+2)/2 = 1.0. With no filled bucket the result
        /// is 0.0/0.0, which is NaN.
        /// </summary>
        public double AvgSideLinkDepth
        {
            get
            {
                int sums = 0;
                int filledBuckets = 0;
                foreach (ISymbol symLink in this.mTable)
                {
                    if (symLink == null) continue;
                    
                    filledBuckets++;
                    
                    for (ISymbol lookAhead = symLink.SideLink;
                         lookAhead != null;
                         lookAhead = lookAhead.SideLink)
                    {
                        ++sums;
                    }
                }
                return (double) sums/(double) filledBuckets;
            }
        }

        public long TimeInFind
        {
            get { return 0; }
        }

        public long NumberOfFinds
        {
            get { return 0; }
        }

        public int UnqualifiedLookups
        {
            get { return 0; }
        }
        #endregion

       
        /// <summary>
        /// Counts buckets whose chain has at least greaterThan symbols after its head: with 2, a
        /// three-symbol chain counts and a two-symbol chain does not. A value of 0 or less counts
        /// every non-empty bucket.
        /// </summary>
        public int CountSideLinksGreaterThan(int greaterThan)
        {
            int overAmt = 0;

            foreach (ISymbol symLink in this.mTable)
            {
                if (symLink == null)
                {
                    continue;
                }
                int symCount = 0;
                for (ISymbol lookAhead = symLink.SideLink;
                     lookAhead != null;
                     lookAhead = lookAhead.SideLink)
                {
                    symCount++;
                }
                if (symCount >= greaterThan)
                {
                    ++overAmt;
                }
            }
            return overAmt;
        }

        /// <summary>
        /// Builds the full list of matching symbols only to count it, so each call scans the whole
        /// table; symbols of types derived from T count too.
        /// </summary>
        public int GetTypeCount<T>() where T : class, ISymbol
        {
            var all = GetAllItems<T>();
            return all.Count;
        }

        /// <summary>
        /// Imports symbols to be used by the compiler from a predetermined XML format. Not all include
        /// files need to be loaded in (such as sqlext.inc, jschedule.inc, jerrors.inc)
        /// </summary>
        public void ImportSymbolsFromIncludes(string resourceName)
        {
            object resData = null;
            // The manager reads this assembly's Resources. resourceName is tried as a resource key
            // first, and if that yields nothing, as a file path.
            ResourceManager rm = new ResourceManager("Elmerio.TD.Compiler.Typhoon.Resources", typeof(TD.Compiler.Typhoon.Resources).Assembly);
            try
            {
                resData = rm.GetObject(resourceName);
            }
            catch (Exception)
            {
                // The failure is logged at Load phase with the code's default severity. If that
                // level is an error, Add throws LoadException and the method ends; otherwise
                // resData stays null and the name is tried as a file path.
                CompilationContext.ErrorEngine.Add(ErrorPhase.Load, ErrorCode.SymbolResourceException, ErrorSeverity.Default, 0, resourceName);
            }

            if(resData != null)
            {
                // Only a string resource is treated as XML text; a resource of any other type is
                // logged and nothing is imported.
                if (resData is string)
                {
                    ImportExternalSchema(resourceName, resData as string);
                }
                else
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Load, ErrorCode.SymbolResourceIsNotString, ErrorSeverity.Default, 0, resourceName);
            }
            else
                this.ImportExternalSchema(resourceName);
        }

        /// <summary>
        /// The dedup key is fi.Name, the file name without its folder, so a second file with the
        /// same name in another folder is skipped as already imported.
        /// </summary>
        void ImportExternalSchema(string filePath)
        {
            FileInfo fi = new FileInfo(filePath);
            if (!fi.Exists)
            {
                // A name containing a dot is reported as a missing file and one without as a
                // missing resource; in either case nothing is imported.
                if(filePath.Contains("."))
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Load, ErrorCode.SymbolLoadFromFile, ErrorSeverity.Default, 0, filePath); 
                else
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Load, ErrorCode.SymbolLoadFromResource, ErrorSeverity.Default, 0, filePath); 
                
                return;
            }
            else
                ImportExternalSchema(fi.Name, File.ReadAllText(filePath));
        }

        static void ImportExternalSchema(string dataName, string schemaXMLString)
        {
            if (!mImportedSymFiles.Contains(dataName)) {
                // avoid trying to load/re-process a schema file from the <Include> list which might appear once for every
                // subordinate resource file that gets added. While this isn't such a big deal for the big sal_fcn_lookup, the
                // overlaps make the symbol imports look so confused it's hard to tell what's being picked up what time
                mImportedSymFiles.Add(dataName);
                // The name was recorded before parsing, so data that fails here is not retried
                // under the same name.
                try
                {
                    StringReader reader = new StringReader(schemaXMLString);
                    XmlDocument symbolImportXML = new XmlDocument();
                    // With no resolver set, loading fetches no external DTDs or entities.
                    symbolImportXML.XmlResolver = null;
                    symbolImportXML.Load(reader);
                    ImportExternalSchema(dataName, symbolImportXML);
                    symbolImportXML = null;
                    reader = null;
                }
                catch (Exception)
                {
                    // Catches every failure, including SymbolImportException from validation.
                    // SevereError is neither Warning nor Info, so this Add always throws
                    // LoadException, and the caught exception's message is not passed on.
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Load, ErrorCode.LoadInvalidAXLFormat, ErrorSeverity.SevereError, 0, dataName);
                }
            }
        }

        static void ImportExternalSchema(string dataName, XmlDocument symbolImportXML)
        {
            ValidationEventHandler eventHandler = new ValidationEventHandler(SchemaValidationHandler);
            
            // Attaching the compiled set lets Validate check the whole document against the import
            // schema.
            symbolImportXML.Schemas = mSymbolImportSchemaSet;

            try
            {
                // A fresh list for each document keeps earlier messages out of this check; any
                // entry, warnings included, stops the import below.
                mSchemaErrors = new List<string>();

                symbolImportXML.Validate(eventHandler);
            }
            catch (Exception eX)
            {
                throw new SymbolImportException("Exception occurred validating symbol import data for \"" + dataName + "\":\r\n" + eX.Message);
            }
            if (mSchemaErrors.Count > 0)
            {
                throw new SymbolImportException("Error occurred validating symbol import data for \"" + dataName + "\":\r\n" + mSchemaErrors[0]);
            }
            // Takes the first symbolimport element anywhere in the document; only its direct
            // children named ASSEMBLY, in any letter case, are imported, and other children are
            // ignored.
            XmlNode symbImportNode = symbolImportXML.GetElementsByTagName("symbolimport")[0];
            foreach (XmlNode childNode in symbImportNode.ChildNodes)
            {
                if (childNode.Name.Equals("ASSEMBLY", StringComparison.OrdinalIgnoreCase))
                {
                    ImportAssemblySchema(childNode);
                }
            }
        }

        /// <summary>
        /// Records both errors and warnings, each prefixed with its level; callers treat any entry
        /// as a failure.
        /// </summary>
        static void SchemaValidationHandler(object sender, ValidationEventArgs e)
        {
            switch (e.Severity)
            {
                case XmlSeverityType.Error:
                    mSchemaErrors.Add("Error: " + e.Message);
                    break;
                case XmlSeverityType.Warning:
                    mSchemaErrors.Add("Warning: " + e.Message);
                    break;
            }
        }

        static void ImportAssemblySchema(XmlNode assemblyXML)
        {
            string assemblyName = "";
            assemblyName = assemblyXML.Attributes["name"].Value;

            // Importing this one assembly marks the current compilation as using automation.
            if (assemblyName == "Elmerio.TD.Runtime.Automation")
            {
                CompilationContext.Current.UsesAutomation = true;
            }

            foreach(XmlNode childNode in assemblyXML.ChildNodes)
            {
                if (childNode.Name == "class")
                {
                    string className = childNode.Attributes["name"].Value;
                    string nameSpace = MapNameSpace(childNode.Attributes["namespace"].Value);
                    string symbolName;

                    // The symbol attribute falls back to the class name when absent, and it is the
                    // third part of the key used to find an existing class.
                    if (childNode.Attributes["symbol"] != null)
                        symbolName = childNode.Attributes["symbol"].Value;
                    else
                        symbolName = className;

                    bool fFoundExisting = false;
                    // An existing class with the same key is reused, and LoadFromXML runs on it
                    // again, so several entries for one class load into one object; only a new
                    // class is added to the list.
                    ExternalClass externalClass = GetClass(nameSpace, className, symbolName, out fFoundExisting);
                    externalClass.Assembly = assemblyName;
                    externalClass.LoadFromXML(childNode);
                    if(!fFoundExisting)
                        mExternalClasses.Add(externalClass);
                }
                else if (childNode.Name == "form")
                {
                    string className = childNode.Attributes["name"].Value;
                    string nameSpace = MapNameSpace(childNode.Attributes["namespace"].Value);
                    string symbolName;

                    if (childNode.Attributes["symbol"] != null)
                        symbolName = childNode.Attributes["symbol"].Value;
                    else
                        symbolName = className;

                    // Forms are never merged: each form element adds a new ExternalForm, even when
                    // the same name was imported before.
                    ExternalForm newExternalForm = new ExternalForm();
                    newExternalForm.Name = className;
                    newExternalForm.Namespace = nameSpace;
                    newExternalForm.SymbolName = symbolName;
                    newExternalForm.Assembly = assemblyName;
                    newExternalForm.LoadFromXML(childNode);
                    mExternalForms.Add(newExternalForm);
                }
                else if (childNode.Name == "enumeration")
                {
                    string enumName = childNode.Attributes["name"].Value;
                    string nameSpace = MapNameSpace(childNode.Attributes["namespace"].Value);
                    string symbolName;
                    if (childNode.Attributes["symbol"] != null)
                        symbolName = childNode.Attributes["symbol"].Value;
                    else
                        symbolName = enumName;

                    bool fFoundExisting;
                    ExternalEnumeration extEnum = GetEnumeration(nameSpace, enumName, symbolName, out fFoundExisting);
                    extEnum.Assembly = assemblyName;
                    // An existing enumeration keeps its first XML content and is not reloaded, but
                    // its Assembly is still overwritten with the current assembly name.
                    if (!fFoundExisting)
                    {
                        extEnum.LoadFromXML(childNode);
                        mExternalEnums.Add(extEnum);
                    }
                }
            }
        }

        /// <summary>
        /// Replaces a known placeholder with its runtime namespace and returns any other value
        /// unchanged; $SYS_NS$ and $NUM_NS$ both map to the same namespace.
        /// </summary>
        static string MapNameSpace(string nameSpace)
        {
            string retNameSpace = nameSpace;
            switch (nameSpace)
            {
                case "$WIN_NS$":
                    retNameSpace = "Elmerio.TD.Runtime.Windows";
                    break;
                case "$SYS_NS$":
                    retNameSpace = "Elmerio.TD.Runtime.SalSystem";
                    break;
                case "$NUM_NS$":
                    retNameSpace = "Elmerio.TD.Runtime.SalSystem";
                    break;
                case "$FLAT_NS$":
                    retNameSpace = "Elmerio.TD.Runtime.Flat";
                    break;
                case "$RPT_NS$":
                    retNameSpace = "Elmerio.TD.Runtime.Report";
                    break;
                case "$WAPI_NS$":
                    retNameSpace = "Elmerio.TD.Runtime.WinAPI";
                    break;
                case "$DB_NS$":
                    retNameSpace = "Elmerio.TD.Runtime.Database";
                    break;
                case "$WIN_WPF_NS$":
                    retNameSpace = "Elmerio.TD.Runtime.Wpf.Emulation";
                    break;
            }
            return retNameSpace;
        }

        /// <summary>
        /// Searches the imported classes one by one. The key joins namespace and name with a dot,
        /// so ("A.B", "C") and ("A", "B.C") compare equal, and the symbol name must match too. A
        /// new class is returned without being added to the list.
        /// </summary>
        static ExternalClass GetClass(string nameSpace, string name, string symbolName, out bool foundExisting)
        {
            ExternalClass newExternalClass;
            foreach(ExternalClass extClass in mExternalClasses)
            {
                if (extClass.Namespace + "." + extClass.Name == nameSpace + "." + name &&
                    extClass.SymbolName == symbolName)
                {
                    foundExisting = true;
                    return extClass;
                }
            }
            newExternalClass = new ExternalClass();
            newExternalClass.Name = name;
            newExternalClass.Namespace = nameSpace;
            newExternalClass.SymbolName = symbolName;
            foundExisting = false;
            return newExternalClass;
        }

        /// <summary>
        /// Uses the same key and matching rules as GetClass, applied to the imported enumerations.
        /// </summary>
        static ExternalEnumeration GetEnumeration(string nameSpace, string name, string symbolName, out bool foundExisting)
        {
            ExternalEnumeration newExternalEnum;
            foreach (ExternalEnumeration extEnum in mExternalEnums)
            {
                if (extEnum.Namespace + "." + extEnum.Name == nameSpace + "." + name &&
                    extEnum.SymbolName == symbolName)
                {
                    foundExisting = true;
                    return extEnum;
                }
            }
            newExternalEnum = new ExternalEnumeration();
            newExternalEnum.Name = name;
            newExternalEnum.Namespace = nameSpace;
            newExternalEnum.SymbolName = symbolName;
            foundExisting = false;
            return newExternalEnum;
        }

        /// <summary>
        /// Every imported class, form and enumeration gets LoadSymbols before any class gets
        /// LoadClassLinks. The second pass takes its classes from the table rather than the import
        /// list, so every ExternalClass in the table is linked. Always returns true.
        /// </summary>
        public bool LoadExternalSymbols()
        {
            foreach (ExternalClass extClass in mExternalClasses)
            {
                extClass.LoadSymbols(this);
            }
            foreach (ExternalForm extForm in mExternalForms)
            {
                extForm.LoadSymbols(this);
            }
            foreach (ExternalEnumeration extEnum in mExternalEnums)
            {
                extEnum.LoadSymbols(this);
            }

            var classes = this.GetAllItems<ExternalClass>();
            foreach (ExternalClass extClass in classes)
            {
                extClass.LoadClassLinks(this);
            }
            return true;
        }

        /// <summary>
        /// Resets the shared import state and imports the core symbols before the table exists; the
        /// import methods are static and never touch mTable. 3000 spare slots are added, so an
        /// expected count of 500 gives a 3500-bucket table.
        /// </summary>
        public void Initialize(int expectedNumberOfItems)
        {
            mExternalClasses = new List<ExternalClass>();
            mExternalForms = new List<ExternalForm>();
            mExternalEnums = new List<ExternalEnumeration>();
            mImportedSymFiles = new HashSet<string>();

            ImportExternalSchema("Core SAL Symbols", Resources.sal_fcn_lookup);
            expectedNumberOfItems += 3000;

            mTable = new ISymbol[expectedNumberOfItems];
            mTableSize = expectedNumberOfItems;
            // Hash results index mTable directly, so the size is published here before any AddItem
            // or lookup.
            SALContext.HashLimit = mTableSize;
            mNumCollisions = 0;
            mNumItems = 0;
        }

        public void AddItem(ISymbol newItem)
        {
            AddItem(newItem, 0);
        }
        
        /// <summary>
        /// hItem only identifies the item in duplicate-symbol errors. The symbol is still added
        /// after a duplicate is reported, unless that error's severity makes Add throw.
        /// </summary>
        public void AddItem(ISymbol newItem, int hItem)
        {
            if(newItem == null)
            {
                throw new ArgumentNullException("newItem");
            }

            int hashCode = SALContext.Hash(newItem.SymbolName);
            int sideDepth;
            ISymbol itemLink = this.mTable[hashCode];

            // If there is no initial entry for that hash entry then simply enter it,
            // otherwise create or look at the available side links
            if (itemLink == null)
            {
                sideDepth = 1;
                this.mTable[hashCode] = newItem;
            }
            else
            {
                // Only a global symbol meeting a global symbol of the same name is a duplicate;
                // same-named non-global symbols share a chain without any report.
                bool isGlobalSym = newItem.IsGlobalSymbol;
                if(isGlobalSym &&
                   itemLink.IsGlobalSymbol && 
                   itemLink.SymbolName == newItem.SymbolName)
                {
                    // At the chain head a duplicate is reported as CompileDuplicateSymbol,
                    // whatever the existing symbol's type.
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Load, ErrorCode.CompileDuplicateSymbol, ErrorSeverity.Default, hItem, itemLink.SymbolName);
                }

                // Depth counts the head as 1, and the new symbol sits one past the last link, so a
                // third symbol in one bucket ends with sideDepth 3.
                sideDepth = 2;
                this.mNumCollisions++;
                while (itemLink.SideLink != null)
                {
                    itemLink = itemLink.SideLink;
                    ++sideDepth;

                    // Helps debugging, this should never be hit unless the symbol table is messed up
                    if (sideDepth > 1000)
                    {
                        throw new Exception("Maximum sideways depth exceeded in symbol table");
                    }
                    if (isGlobalSym && 
                        itemLink.IsGlobalSymbol && 
                        itemLink.SymbolName == newItem.SymbolName)
                    {
                        // Further down the chain, a clash with one of these external symbol types
                        // gets its own error code.
                        if (itemLink is ExternalClass ||
                            itemLink is ExternalConstant ||
                            itemLink is ExternalEnumeration ||
                            itemLink is ExternalField ||
                            itemLink is ExternalForm ||
                            itemLink is ExternalFunction ||
                            itemLink is ExternalProperty)
                        {
                            CompilationContext.ErrorEngine.Add(ErrorPhase.Load, ErrorCode.CompileDuplicateExtSymbol, ErrorSeverity.Default, hItem, itemLink.SymbolName);
                        }
                        else 
                            CompilationContext.ErrorEngine.Add(ErrorPhase.Load, ErrorCode.CompileDuplicateSymbol, ErrorSeverity.Default, hItem, itemLink.SymbolName);
                    }
                }
                // Appending at the tail keeps insertion order, so lookups return the earliest
                // added symbol of a name.
                itemLink.SideLink = newItem;
            }
            // Size counts every insertion, duplicates included.
            this.mNumItems++;

            // Keep track of the longest sideway link
            if (sideDepth > this.mMaxSideDepth)
                this.mMaxSideDepth = sideDepth;
        }

        /// <summary>
        /// Locates the item in the symbol table by the string name variable passed in
        /// </summary>
        public bool FindItem(string itemName, out ISymbol foundItem)
        {
            // Initialize local variables to be used and work on finding the respective hash code
            int hashCode;
            bool returnResult = false;

            foundItem = null;
            hashCode = SALContext.Hash(itemName);
            ISymbol itemLink = this.mTable[hashCode];

            // Check the primary link
            if (itemLink != null)
            {
                // Names are compared with case-sensitive ordinal equality. The first match in
                // chain order wins, which is the earliest added symbol with that name.
                if (itemLink.SymbolName == itemName)
                {
                    foundItem = itemLink;
                    returnResult = true;
                }
                else
                {
                    // Search the side links for the requested item
                    while (itemLink.SideLink != null)
                    {
                        itemLink = itemLink.SideLink;
                        if (itemLink.SymbolName == itemName)
                        {
                            foundItem = itemLink;
                            returnResult = true;
                            break;
                        }
                    }
                }
            }
            return returnResult;
        }

        public bool FindGlobalItem(string itemName, out ISymbol foundItem) 
        { 
            // Initialize local variables to be used and work on finding the respective hash code 
            int hashCode; 
            bool returnResult = false; 
            foundItem = null; 
               
            // Unlike FindItem, a null name is rejected before hashing.
            if(itemName == null) 
                throw new ArgumentNullException("itemName"); 
            hashCode = SALContext.Hash(itemName); 
            ISymbol symLink = this.mTable[hashCode];
             // Check the primary link 
            if (symLink != null) 
            { 
                // A same-named non-global symbol is passed over, so a later global symbol in the
                // chain can still be found.
                if (symLink.SymbolName == itemName && symLink.IsGlobalSymbol) 
                { 
                    foundItem = symLink; 
                    returnResult = true; 
                } 
                else 
                { 
                    // Search the side links for the requested item 
                    while (symLink.SideLink != null) 
                    { 
                        symLink = symLink.SideLink; 
                        if (symLink.SymbolName == itemName && symLink.IsGlobalSymbol) 
                        { 
                            foundItem = symLink; 
                            returnResult = true; 
                            break; 
                        } 
                    } 
                } 
            } 
            return returnResult; 
        }

        /// <summary>
        /// Returns item first, then every other symbol in its bucket with the same name, in chain
        /// order. item is skipped by reference during the scan, so it is never listed twice, and it
        /// need not be in the table.
        /// </summary>
        public IList<ISymbol> FindAllItems(ISymbol item)
        {
            IList<ISymbol> symList = new List<ISymbol>();
            symList.Add(item);
            int hashCode = SALContext.Hash(item.SymbolName);
            ISymbol symLink = mTable[hashCode];
            while (symLink != null)
            {
                if (symLink != item && symLink.SymbolName == item.SymbolName)
                {
                    symList.Add(symLink);
                }
                symLink = symLink.SideLink;
            }
            return symList;
        }

        /// <summary>
        /// Walks the buckets in array order and each chain from its head, keeping every symbol that
        /// casts to SymType, including derived types.
        /// </summary>
        IList<SymType> GetAllItems<SymType>() where SymType : class, ISymbol
        {
            IList<SymType> symList = new List<SymType>();

            foreach (ISymbol symLink in this.mTable)
            {
                if (symLink != null)
                {
                    SymType currLink = symLink as SymType;
                    if (currLink != null)
                        symList.Add(currLink);
                    for (ISymbol lookAhead = symLink.SideLink;
                             lookAhead != null;
                             lookAhead = lookAhead.SideLink)
                    {
                        currLink = lookAhead as SymType;
                        if (currLink != null)
                        {
                            symList.Add(currLink);
                        }
                    }
                }
            }
            return symList;
        }

    }
}
