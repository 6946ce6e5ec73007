/*
 * Collects compiler diagnostics as a list and turns each one's code into text. On construction it
 * fills a table, indexed by the numeric error code, from an embedded XML resource that gives each
 * code a default severity, a migration flag and short and long English messages. Every Add
 * resolves a Default severity from that table, stores at most 2000 items and updates the counters.
 * It throws a phase-specific exception for anything other than a warning or info, so reporting an
 * error also stops the caller. Export and the description methods format stored items from the
 * table, and CompileMigrationData groups migration-flagged items by code for MigrationIssues and
 * MigrationIssueKeys.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using System.Resources;
using System.Collections;

namespace Elmerio.TD.Compiler.Typhoon
{
    /// <summary>
    /// The error engine logs errors and warnings that are encountered in the compilation process. The error engine
    /// is also responsible for building a explanatory strings associated with the message codes.
    /// </summary>
    public class ErrorEngine : List<ErrorItem>
    {
        /// <summary>
        /// Counted for every added item, including those past the 2000-item cap, so the counters
        /// can exceed CountType, which looks only at stored items.
        /// </summary>
        private int mNumErrors;
        private int mNumWarnings;
        /// <summary>
        /// Slot n holds the entry for ErrorCode n; there are 1200 slots, so a code of 1200 or more
        /// throws IndexOutOfRangeException on any lookup.
        /// </summary>
        private ErrorLookupItem[] mErrorLookupTable;
        /// <summary>
        /// Null until CompileMigrationData runs and again after ClearMigrationData; the two
        /// migration properties hand out these fields directly.
        /// </summary>
        private Dictionary<ErrorCode, MigrationIssue> mMigrationIssues;
        /// <summary>
        /// Codes in the order their first migration item appears in the list, an order the
        /// dictionary itself does not promise.
        /// </summary>
        private List<ErrorCode> mMigrationIssueKeys;

        public ErrorEngine()
        {
            this.InitializeLookupTable();
        }

        public int NumErrors
        {
            get { return mNumErrors; }
        }

        public int NumWarnings
        {
            get { return mNumWarnings; }
        }

        public IDictionary<ErrorCode, MigrationIssue> MigrationIssues { get { return mMigrationIssues; } }

        public IList<ErrorCode> MigrationIssueKeys { get { return mMigrationIssueKeys; } }

        /// <summary>
        /// A call with a single extra text binds here, and that text becomes the ItemName; more
        /// texts go through the params overload and become the Items array.
        /// </summary>
        public void Add(ErrorPhase phase, ErrorCode code, ErrorSeverity severity, int hItem, string extraText)
        {
            DoAdd(new ErrorItem(phase, code, severity, hItem, extraText));
        }

        public void Add(ErrorPhase phase, ErrorCode code, ErrorSeverity severity, int hItem, params string[] extraTexts)
        {
            DoAdd(new ErrorItem(phase, code, severity, hItem, extraTexts));
        }

        /// <summary>
        /// ErrorItem is a struct, so the severity is resolved on this local copy before it is
        /// stored and tested; the stored entry and any thrown exception both carry the resolved
        /// level.
        /// </summary>
        void DoAdd(ErrorItem errItem)
        {
            // After 2000 entries new items are no longer stored, but their severity is still
            // resolved and checked, so errors still throw and warnings do not.
            if (errItem.Severity == ErrorSeverity.Default)
            {
                // An entry whose XML had no severity attribute resolves to Error.
                errItem.Severity = mErrorLookupTable[(int)errItem.Code].DefaultSeverity;
            }
            if (base.Count < 2000)
            {
                this.Add(errItem);
            }
            // Only Warning raises the warning count, and every level other than Warning and Info
            // counts as an error, so Info raises neither counter.
            if (errItem.Severity == ErrorSeverity.Warning)
                mNumWarnings++;
            if (errItem.Severity != ErrorSeverity.Warning && errItem.Severity != ErrorSeverity.Info)
            {
                mNumErrors++;
                // Load gives LoadException, Analyze gives AnalyzeException, and any other phase
                // gives EmitException; each carries the code, the resolved severity and ItemName,
                // which is null for items built from an Items array.
                if (errItem.Phase == ErrorPhase.Load)
                {
                    throw new LoadException(errItem.Code, errItem.Severity, errItem.ItemName);
                }
                else if (errItem.Phase == ErrorPhase.Analyze)
                {
                    throw new AnalyzeException(errItem.Code, errItem.Severity, errItem.ItemName);

                }
                else
                    throw new EmitException(errItem.Code, errItem.Severity, errItem.ItemName);
            }
        }

        /// <summary>
        /// Severity is tested as a bit mask, so errType may combine several levels; only stored
        /// items, at most 2000, are counted.
        /// </summary>
        public int CountType(ErrorSeverity errType)
        {
            int errCount = 0;
            foreach (ErrorItem ei in this)
            {
                if ((ei.Severity & errType) != 0)
                {
                    errCount++;
                }
            }
            return errCount;
        }

        /// <summary>
        /// Creates or overwrites the file at path and writes every stored item of any level to it.
        /// </summary>
        public void Export(string path)
        {
            using (StreamWriter writer = new StreamWriter(path))
            {
                this.Export(writer, ErrorSeverity.All);
            }
        }

        public void Export(TextWriter writer, ErrorSeverity errType)
        {
            foreach (ErrorItem ei in this)
            {
                if ((ei.Severity & errType) != 0)
                {
                    Export(writer, ei);
                }
            }
        }

        /// <summary>
        /// Each level's own name: Enum.ToString may give any of the aliases that share its value.
        /// </summary>
        private static readonly Dictionary<ErrorSeverity, string> mSeverityNames = new Dictionary<ErrorSeverity, string>
        {
            { ErrorSeverity.Info, nameof(ErrorSeverity.Info) },
            { ErrorSeverity.Warning, nameof(ErrorSeverity.Warning) },
            { ErrorSeverity.Error, nameof(ErrorSeverity.Error) },
            { ErrorSeverity.SevereError, nameof(ErrorSeverity.SevereError) },
            { ErrorSeverity.InternalError, nameof(ErrorSeverity.InternalError) }
        };

        /// <summary>
        /// Writes one line per item: the numeric code, a tab, the severity name, " - " and the
        /// formatted short message. A combined value that is missing from the name table falls back
        /// to ToString.
        /// </summary>
        public void Export(TextWriter writer, ErrorItem ei)
        {
            string severity;
            if (!mSeverityNames.TryGetValue(ei.Severity, out severity))
                severity = ei.Severity.ToString();
            writer.WriteLine(((int)ei.Code).ToString() + "\t" + severity + " - " + ErrorDescription(ei));
        }

        /// <summary>
        /// Takes an error item and returns the formatted string description
        /// </summary>
        public string ErrorDescription(ErrorItem errItem)
        {
            ErrorLookupItem errLookup = mErrorLookupTable[(int)errItem.Code];
            string errMessage = errLookup.Message;

            // Item strings are used as format arguments; an ItemName, even an empty one, takes
            // priority over the Items array.
            if (errItem.ItemName != null)
            {
                errMessage = string.Format(errMessage, errItem.ItemName);
            }
            else if (errItem.Items != null)
            {
                // A string[] is accepted as the params object array, so each element fills its own
                // placeholder: "{0} in {1}" with Items ["A","B"] gives "A in B".
                errMessage = string.Format(errMessage, errItem.Items);
            }
            // With neither ItemName nor Items set, the raw message is returned with its
            // placeholders still in it.
            return errMessage;
        }

        /// <summary>
        /// Takes an error item and returns the formatted string description
        /// </summary>
        public string LongErrorDescription(ErrorItem errItem)
        {
            // The long text is returned as stored; the item's names are not substituted into it.
            ErrorLookupItem errLookup = mErrorLookupTable[(int)errItem.Code];
            return errLookup.LongMessage;
        }

        /// <summary>
        /// Takes an error item and returns the formatted string description
        /// </summary>
        public string LongErrorDescription(ErrorCode errCode)
        {
            return mErrorLookupTable[(int)errCode].LongMessage;
        }

        /// <summary>
        /// True only when the code's XML entry had migration="true".
        /// </summary>
        public bool IsMigrationRelated(ErrorItem errItem)
        {
            ErrorLookupItem errLookup = mErrorLookupTable[(int)errItem.Code];
            return errLookup.IsMigrationIssue;
        }

        /// <summary>
        /// Takes an error item and returns the formatted string description
        /// </summary>
        public string ErrorDescription(ErrorCode errCode)
        {
            return mErrorLookupTable[(int)errCode].Message;
        }

        /// <summary>
        /// Takes an error item and returns the formatted string description
        /// </summary>
        public string ErrorDescription(AnalyzeException exc)
        {
            ErrorLookupItem errLookup = mErrorLookupTable[(int)exc.FailureReason];
            string errMessage = errLookup.Message;

            // Unlike the ErrorItem overload, an empty item name leaves the message unformatted
            // here.
            if (!string.IsNullOrEmpty(exc.ErrorItem))
            {
                errMessage = string.Format(errMessage, exc.ErrorItem);
            }
            return errMessage;
        }

        public void CompileMigrationData()
        {
            // Both collections are rebuilt from scratch on every call, so earlier results are
            // dropped rather than merged.
            mMigrationIssues = new Dictionary<ErrorCode, MigrationIssue>();
            mMigrationIssueKeys = new List<ErrorCode>();
            MigrationIssue issue;
            foreach (ErrorItem errItem in this)
            {
                if (this.IsMigrationRelated(errItem))
                {
                    // All items with one code share one issue, whose long description is taken
                    // when the first such item is met; each item then adds its hItem, duplicates
                    // included.
                    if (mMigrationIssues.ContainsKey(errItem.Code))
                    {
                        issue = mMigrationIssues[errItem.Code];
                    }
                    else
                    {
                        issue = new MigrationIssue(errItem.Code, this.LongErrorDescription(errItem));
                        mMigrationIssues.Add(errItem.Code, issue);
                        mMigrationIssueKeys.Add(errItem.Code);
                    }
                    issue.hItems.Add(errItem.hItem);
                }
            }
        }

        /// <summary>
        /// After this call both migration properties return null until CompileMigrationData runs
        /// again.
        /// </summary>
        public void ClearMigrationData()
        {
            mMigrationIssues = null;
            mMigrationIssueKeys = null;
        }

        private void InitializeLookupTable()
        {
            try
            {
                mErrorLookupTable = new ErrorLookupItem[1200];
                // The resource is XML text, and each error element anywhere in it becomes one
                // table entry.
                StringReader reader = new StringReader(Resources.error_messages);
                XmlDocument errorMsgList = new XmlDocument();
                errorMsgList.Load(reader);
                XmlNodeList errorList = errorMsgList.GetElementsByTagName("error");
                foreach (XmlNode errorNode in errorList)
                {
                    XmlAttribute severityAttrib = errorNode.Attributes["severity"];
                    XmlAttribute migrationAttrib = errorNode.Attributes["migration"];
                    ErrorLookupItem lookupItem = new ErrorLookupItem();

                    if (severityAttrib != null)
                    {
                        try
                        {
                            // Enum.Parse is case-sensitive here and also accepts numbers or
                            // comma-separated names; a value that fails is wrapped with the text
                            // that was given.
                            lookupItem.DefaultSeverity = (ErrorSeverity)(Enum.Parse(typeof(ErrorSeverity), severityAttrib.Value));
                        }
                        catch (Exception eX)
                        {
                            throw new Exception("Invalid error severity specified <" + severityAttrib.Value + "> for error", eX);
                        }
                    }
                    else
                    {
                        lookupItem.DefaultSeverity = ErrorSeverity.Error;
                    }

                    if (migrationAttrib != null)
                    {
                        // Only the exact text "true" sets the flag; "True" or "1" leave it false.
                        lookupItem.IsMigrationIssue = migrationAttrib.Value == "true";
                    }
                    else
                    {
                        lookupItem.IsMigrationIssue = false;
                    }

                    ErrorCode hItem;
                    try
                    {
                        // Parsed case-insensitively, unlike severity. The parsed code picks the
                        // slot, so a later element with the same enum replaces an earlier one.
                        hItem = (ErrorCode)(Enum.Parse(typeof(ErrorCode), errorNode.Attributes["enum"].Value, true));
                    }
                    catch (Exception eX)
                    {
                        throw new Exception("Invalid enum specified <" + errorNode.Attributes["enum"] + "> for error", eX);
                    }
                    foreach (XmlNode childNode in errorNode.ChildNodes)
                    {
                        // Child names are lower-cased before matching, so SHORT_MSG matches too;
                        // other children are ignored, and a missing one leaves that message unset.
                        switch(childNode.Name.ToLower())
                        {
                            case "short_msg":
                                lookupItem.Message = this.LoadErrorText(childNode, "english");
                                break;
                            case "long_msg":
                                lookupItem.LongMessage = this.LoadErrorText(childNode, "english");
                                break;
                        }
                    }
                    mErrorLookupTable[(int)hItem] = lookupItem;
                }
            }
            catch (Exception eX)
            {
                throw eX;
            }            
        }
        /// <summary>
        /// Returns the trimmed text of the first child whose name equals language exactly, or an
        /// empty string if no child matches.
        /// </summary>
        string LoadErrorText(XmlNode curNode, string language)
        {
            string errItemText = "";
            foreach (XmlNode childNode in curNode)
            {
                if (childNode.Name == language)
                {
                    errItemText = childNode.InnerText.Trim();
                    break;
                }
            }
            return errItemText;
        }
    }
}
