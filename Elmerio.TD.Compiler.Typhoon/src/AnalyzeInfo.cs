/*
 * Describes one function argument by its datatype, by-reference and buffering flags, class name
 * and class symbol, and optional cast list, and gives an ordered list of such descriptions that
 * carries one list-wide flag.
 */
using System.Collections.Generic;

namespace Elmerio.TD.Compiler.Typhoon
{
    public struct FcnArgInfo
    {
        public Datatype ArgType;
        public bool IsByRef;
        public bool IsBuffered;
        public bool IsBufferedOneWay;
        public string ClassName;
        public ISymbol ClassVar;
        public bool IsCast;
        public List<ISymbol> CastList;

        /// <summary>
        /// Only the type, by-reference flag and class data come in; the buffering and cast flags
        /// start false and CastList starts null.
        /// </summary>
        public FcnArgInfo(Datatype newArgType, bool newArgIsByref, string newClassName, ISymbol newClassVar)
        {
            this.ArgType = newArgType;
            this.IsByRef = newArgIsByref;
            this.IsBuffered = false;
            this.IsBufferedOneWay = false;
            this.ClassName = newClassName;
            this.ClassVar = newClassVar;
            this.IsCast = false;
            this.CastList = null;
        }

        /// <summary>
        /// Copies field by field; CastList is copied as a reference, so both structs share one list
        /// and a change to its contents shows in both.
        /// </summary>
        public FcnArgInfo(FcnArgInfo argInfo)
        {
            this.ArgType = argInfo.ArgType;
            this.IsByRef = argInfo.IsByRef;
            this.IsBuffered = argInfo.IsBuffered;
            this.IsBufferedOneWay = argInfo.IsBufferedOneWay;
            this.ClassName = argInfo.ClassName;
            this.ClassVar = argInfo.ClassVar;
            this.IsCast = argInfo.IsCast;
            this.CastList = argInfo.CastList;
        }
    }

    public class ArgInfoList : List<FcnArgInfo>
    {
        public bool NeedsWincontextArg { get; set; }
    }
}
