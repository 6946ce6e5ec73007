/*
 * Holds one diagnostic: the compile phase, the error code, the severity, an integer item handle,
 * and either a single item name or an array of item strings for the message. The constructors
 * differ only in whether the phase is given, with Analyze used when it is not, and in which of
 * ItemName and Items is set; the other is always null. Being a struct, an item is copied on
 * assignment, so ErrorEngine sets the resolved severity on its own copy before storing it.
 */
namespace Elmerio.TD.Compiler.Typhoon
{
    /// <summary>
    /// Represents a error that will be or has occurred during compilation
    /// </summary>
    public struct ErrorItem
    {
        private ErrorPhase mPhase;
        private ErrorCode mCode;
        private ErrorSeverity mSeverity;
        private int mhItem;
        private string mItemName;
        private string[] mItems;

        public ErrorCode Code
        {
            get { return mCode; }
            set { mCode = value; }
        }

        /// <summary>
        /// Carried through unchanged; ErrorEngine's migration grouping collects it for each code.
        /// </summary>
        public int hItem
        {
            get { return mhItem; }
            set { mhItem = value; }
        }

        public ErrorPhase Phase
        {
            get { return mPhase; }
            set { mPhase = value; }
        }

        public ErrorSeverity Severity
        {
            get { return mSeverity; }
            set { mSeverity = value; }
        }

        public string ItemName
        {
            get { return mItemName; }
            set { mItemName = value; }
        }

        public string[] Items
        {
            get { return mItems; }
            set { mItems = value; }
        }

        public ErrorItem(ErrorCode code, ErrorSeverity severity, int hItem, string itemName)
        {
            this.mPhase = ErrorPhase.Analyze;
            this.mCode = code;
            this.mSeverity = severity;
            this.mhItem = hItem;
            this.mItemName = itemName;
            this.mItems = null;
        }

        public ErrorItem(ErrorPhase phase, ErrorCode code, ErrorSeverity severity, int hItem, string itemName)
        {
            this.mPhase = phase;
            this.mCode = code;
            this.mSeverity = severity;
            this.mhItem = hItem;
            this.mItemName = itemName;
            this.mItems = null;
        }

        public ErrorItem(ErrorCode code, ErrorSeverity severity, int hItem, string[] items)
        {
            this.mPhase = ErrorPhase.Analyze;
            this.mCode = code;
            this.mSeverity = severity;
            this.mhItem = hItem;
            this.mItemName = null;
            this.mItems = items;
        }

        public ErrorItem(ErrorPhase phase, ErrorCode code, ErrorSeverity severity, int hItem, string[] items)
        {
            this.mPhase = phase;
            this.mCode = code;
            this.mSeverity = severity;
            this.mhItem = hItem;
            this.mItemName = null;
            this.mItems = items;
        }
    }
}
