/*
 * Holds the state of one name lookup inside a function: the host function, the scope being
 * searched, the scope list, the argument list and the reference being resolved. The constructor
 * starts SearchScope at the host function and starts both CurrentReference and RootReference at
 * the given reference. After that, SearchScope, HostFunction and CurrentReference can be moved,
 * while RootReference, hItem, ScopeList and WhenSqlErrorChild stay as constructed. FountItem,
 * SearchScopeLoadInfo, NewReference and WindowKeywordScope are plain slots with no checks.
 */
using System.Linq.Expressions;

namespace Elmerio.TD.Compiler.Typhoon
{
    class AnalyzeContext
    {
        Reference       mCurRef             = null;
        Reference       mRootRef            = null;
        ISymbol         mHostFunction       = null;
        ISymbol         mSearchScope        = null;
        ScopeSwitchList mScopeList          = null;
        ArgInfoList     mArgInfo            = null;
        int             mhItem              = 0;
        bool            mWhenSqlErrorChild  = false;

        internal AnalyzeContext(ISymbol hostFunction, int hItem, ScopeSwitchList scopeList, ArgInfoList argInfo, Reference reference, bool whenSqlChild)
        {
            mHostFunction       = hostFunction;
            // The search begins in the host function itself; moving SearchScope later leaves
            // HostFunction unchanged.
            mSearchScope        = hostFunction;
            mhItem              = hItem;
            mScopeList          = scopeList;
            mArgInfo            = argInfo;
            mCurRef             = reference;
            // Both start equal, but RootReference has no setter, so it keeps this starting
            // reference however often CurrentReference is reassigned.
            mRootRef            = reference;
            mWhenSqlErrorChild  = whenSqlChild;
        }

        internal ArgInfoList ArgInfo
        {
            get { return mArgInfo; }
        }

        /// <summary>
        /// True only when an argument list was passed to the constructor; a null list means the
        /// name is not being called.
        /// </summary>
        internal bool IsFunctionCall
        {
            get { return mArgInfo != null; }
        }

        internal ISymbol HostFunction
        {
            get
            {
                return mHostFunction;
            }

            set
            {
                mHostFunction = value;
            }
        }

        internal ISymbol FountItem
        {
            get;
            set;
        }

        internal int hItem
        {
            get
            {
                return mhItem;
            }
        }

        internal ISymbol SearchScope
        {
            get
            {
                return mSearchScope;
            }

            set
            {
                mSearchScope = value;
            }
        }

        internal ScopeSwitchInfo SearchScopeLoadInfo
        {
            get;
            set;
        }

        internal string NewReference
        {
            get;
            set;
        }

        internal ScopeSwitchList ScopeList
        {
            get
            {
                return mScopeList;
            }
        }

        internal Reference CurrentReference
        {
            get
            {
                return mCurRef;
            }

            set
            {
                mCurRef = value;
            }
        }

        internal Reference RootReference
        {
            get
            {
                return mRootRef;
            }
        }

        internal bool WhenSqlErrorChild
        {
            get
            {
                return mWhenSqlErrorChild;
            }
        }

        internal bool WindowKeywordScope
        {
            get;
            set;
        }
    }
}
