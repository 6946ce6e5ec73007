/*
 * Holds one migration issue: an error code and a description that are fixed when the issue is
 * built, plus a list of integers that callers fill through hItems.
 */
using System.Collections.Generic;

namespace Elmerio.TD.Compiler.Typhoon
{
    public class MigrationIssue
    {
        ErrorCode mErrorCode;
        string mDescription;
        List<int> mhItems;

        internal ErrorCode Code
        {
            get { return mErrorCode; }
        }

        public string Description
        {
            get { return mDescription; }
        }

        public IList<int> hItems
        {
            get { return mhItems; }
        }

        internal MigrationIssue(ErrorCode newCode, string description)
        {
            // The list is created here so hItems is never null, and the property hands out this
            // same list.
            mhItems = new List<int>();

            mErrorCode = newCode;
            mDescription = description;
        }
    }
}
