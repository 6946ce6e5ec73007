/*
 * Represents an external library as a node whose only accepted children are ExternalFunction
 * objects, and carries a thread-safety flag that callers set. Save writes the library name and
 * then each child inside an ExternalLibrary element. Analyze passes only the Structure pass on to
 * the children. Emit asks each function to emit itself unless that function is marked as a no-op.
 */
using System;
using System.IO;

namespace Elmerio.TD.Compiler.DOM
{
    public class ExternalLibrary : SALDOMBase , ISALDOM
    {
        #region Private Members
        bool mIsThreadSafe;
        
        #endregion

        #region Constructors/Destructors

        public ExternalLibrary(ISALDOM parent)
            : base(parent)
        {
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// True if the user has ThreadSafe=true on the program,
        /// library or file for this function in the UNC file.
        /// Defaults to false.
        /// </summary>
        /// <value></value>
        /// <returns></returns>
        /// <remarks></remarks>
        public bool IsThreadSafe
        {
            get { return mIsThreadSafe; }
            set { mIsThreadSafe = value; }
        }
        #endregion

        #region Overridden methods

        /// <summary>
        /// Any other node type is refused, so ExternalFunction is the only child kind that the
        /// Analyze and Emit loops need to handle.
        /// </summary>
        protected override bool IsValidChild(ISALDOM newChild)
        {
            if (newChild as ExternalFunction != null)
                return true;

            return false;
        }

        #endregion

        #region Internal methods

        internal override void Save(StreamWriter saveFile)
        {
            // Write
            saveFile.WriteLine("<ExternalLibrary>");
            saveFile.WriteLine("<name>" + mName + "</name>");

            //Save all of our children.
            foreach (SALDOMBase item in mChildren)
                        item.Save(saveFile);

            saveFile.WriteLine("</ExternalLibrary>");


        }

        #endregion
        #region Analyze / Emit
        public override void Analyze(AnalyzeScope scope)
        {
            // Other passes do nothing here. In the Structure pass, an AnalyzeException from one
            // child is swallowed so the remaining functions are still checked. Any other exception
            // becomes a blocking internal-compiler-error AnalyzeException that carries the
            // original message, and that stops the loop.
            if (scope == AnalyzeScope.Structure)
            {
                foreach (ISALDOM item in mChildren)
                    try 
                    {
                        item.Analyze(scope); 
                    }
                    catch(Typhoon.AnalyzeException)
                    {
                        continue;
                    }
                    catch(Exception ex)
                    {
                        throw new Typhoon.AnalyzeException(Typhoon.ErrorCode.InternalCompilerErrorWithExceptionDetails, Typhoon.ErrorSeverity.Blocking, ex.Message);
                    }
            }

        }

        public override void Emit()
        {
            // Functions flagged EmitAsNoOp produce no output. The type test is repeated because
            // mChildren is walked as ISALDOM.
            foreach (ISALDOM item in mChildren)
                if (item as ExternalFunction != null)
                    if (!(item as ExternalFunction).EmitAsNoOp)
                        item.Emit();
        }

        #endregion

    }
}
