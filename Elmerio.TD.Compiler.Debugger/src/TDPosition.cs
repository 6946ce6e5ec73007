/*
 * Records a source location as a file name, a line (hItemLow) and a column (hItemHigh). It is
 * built either from a debugger source position or from explicit values. Equality and hashing use
 * only the file and the line, so two positions that differ only in column are treated as equal.
 */
using System;
using System.IO;
using Microsoft.Samples.Debugging.MdbgEngine;
using Microsoft.Samples.Debugging.CorDebug;

namespace Elmerio.TD.Compiler.Debugger
{
    public class TDPosition
    {
        string file;
        int hItemLow;
        int hItemHigh;

        /// <summary>
        /// A null position yields an empty file name and zeros. Otherwise the path is cut down to
        /// its file name part.
        /// </summary>
        internal TDPosition(MDbgSourcePosition pos)
        {
            if (pos == null)
            {
                this.file = string.Empty;
                this.hItemLow = 0;
                this.hItemHigh = 0;
                return;
            }

            this.file = Path.GetFileName(pos.Path);
            this.hItemLow = pos.StartLine;
            this.hItemHigh = pos.StartColumn;
        }

        public TDPosition(string file, int hItemLow, int hItemHigh)
        {
            this.file = file;
            this.hItemLow = hItemLow;
            this.hItemHigh = hItemHigh;
        }

        public override int GetHashCode()
        {
            if (this.hItemLow == 0)
                return this.file.GetHashCode();
            return this.file.GetHashCode() % this.hItemLow;
        }
        public override bool Equals(object obj)
        {
            if (obj is TDPosition)
            {
                TDPosition pos = obj as TDPosition;
                // The column is ignored here, which matches GetHashCode using only the file and
                // the line.
                return object.Equals(this.file, pos.file) && this.hItemLow == pos.hItemLow;
            }
            else
                return false;
        }

        public override string ToString()
        {
            return "Position File: " + this.file + " Line: " + this.hItemLow;
        }

        public string File { get { return this.file; } }
        public int HItemLow { get { return this.hItemLow; } }
        public int HItemHigh { get { return this.hItemHigh; } }
    }
}
