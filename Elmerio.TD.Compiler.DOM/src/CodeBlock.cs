using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using Elmerio.TD.Compiler.Typhoon;

namespace Elmerio.TD.Compiler.DOM
{
    /// <summary>
    /// Ordered list of code lines. IsValidChild accepts only CodeLine, and the casts below rely on
    /// that.
    /// </summary>
    public class CodeBlock : SALDOMBase, ISALDOM
    {
        public CodeBlock()
        {
        }

        public CodeBlock(ISALDOM parent)
            : base(parent)
        {
        }

        internal override void InitializeInheritance()
        {
            // Do nothing - there's no properties for a code block!
        }

        public override string ToString()
        {
            return "Code Block";
        }

        protected override bool IsValidChild(ISALDOM newChild)
        {
            return (newChild as CodeLine != null);

        }

        // These two functions are used to determine if we can set the catch-needed flag by searching ahead of the current line
        // We have to track due to limitation in C++ exception handling where the IL execution point does not match the SAL execution point.
        public CodeLine GetNextLineSameIndent(long currentLinehItem)
        {
            int childIndex = 0;
            while (childIndex < mChildren.Count)
            {
                if (mChildren[childIndex].hItem == currentLinehItem)
                    break;
                childIndex++;
            }
            childIndex++;

            while (childIndex < mChildren.Count)
            {
                if ((mChildren[childIndex] as CodeLine).StatementType != StatementType.NonTerminalCode)
                    return mChildren[childIndex] as CodeLine;
                childIndex++;
            }
            return null;
        }


        /// <summary>
        /// Like GetNextLineSameIndent, but also skips Goto and AdjustStack lines to reach the next
        /// line that does real work.
        /// </summary>
        public CodeLine GetNextBranchLineSameIndent(long currentLinehItem)
        {
            int childIndex = 0;
            while (childIndex < mChildren.Count)
            {
                if (mChildren[childIndex].hItem == currentLinehItem)
                    break;
                childIndex++;
            }
            childIndex++;

            while (childIndex < mChildren.Count)
            {
                if ((mChildren[childIndex] as CodeLine).StatementType != StatementType.NonTerminalCode &&
                    (mChildren[childIndex] as CodeLine).StatementType != StatementType.Goto &&
                    (mChildren[childIndex] as CodeLine).StatementType != StatementType.AdjustStack)
                    return mChildren[childIndex] as CodeLine;
                childIndex++;
            }
            return null;
        }
        #region Save
        internal override void Save(StreamWriter saveFile)
        {
            saveFile.WriteLine("<CodeBlock>");
            foreach (SALDOMBase child in mChildren)
            {
                child.Save(saveFile);
            }
            saveFile.WriteLine("</CodeBlock>");
        }

        #endregion

        public override void Analyze(AnalyzeScope scope)
        {
            // Tracks the last terminal line, because NonTerminalCode lines do not break the
            // try/exit pairing checked below.
            CodeLine prevLine = null;

            // Analyze the variables - we still want to see errors about misuse.
            if (scope == AnalyzeScope.Code)
            {
                foreach (CodeLine children in mChildren)
                {
                    if (children.StatementType == StatementType.ExitTry || children.StatementType == StatementType.ExitCatch)
                    {  // An exit from a try or catch must directly follow a try statement or another exit catch
                        if (prevLine == null || (prevLine.StatementType != StatementType.TryStatement && prevLine.StatementType != StatementType.ExitCatch))
                        {
                            CompilationContext.ErrorEngine.Add(ErrorPhase.BuildDom, ErrorCode.CodeLine_ExitStatementNotSeparated, ErrorSeverity.Continuable, hItem, "");
                        }
                    }
                    children.Analyze(scope);
                    if (children.StatementType != StatementType.NonTerminalCode)
                        prevLine = children;
                }
                // Runs only after every line has been analyzed, because the catch-needed check
                // looks ahead at later lines.
                for (int i = 0; i < mChildren.Count; i++)
                {
                    (mChildren[i] as CodeLine).AnalyzeForCatchNeeded();
                }
            }
            else if (scope == AnalyzeScope.Usage)
            {               // Analyze the usage.  We want to capture this whenever possible.
                foreach (CodeLine children in mChildren)
                {
                    children.Analyze(scope);
                }
            }
        }

        public override void Emit()
        {
            foreach (ISALDOM code in mChildren)
            {
                code.Emit();
            }
        }

        public override void  ListUnusedItems(List<ISALDOM> unusedItems)
        {
            return;
        }

        /// <summary>
        /// Returns 0 when code is excluded. Otherwise it is the sum of the children's sizes.
        /// </summary>
        public override int Size(bool includeCode)  // How many bytes does this object use in compiled form?
        {
            int bytes = 0;

            if (!includeCode)
                return 0;

            for (int i = 0; i < mChildren.Count; i++)
            {
                bytes += mChildren[i].Size(includeCode);
            }

            return bytes;
        }
    }
}
