/*
 * Describes one step that symbol lookup records for reaching a member: a switch kind plus scope
 * text, with subclasses that carry a function call or a static-property flag. Steps are gathered
 * in a ScopeSwitchList in lookup order.
 */
namespace Elmerio.TD.Compiler.Typhoon
{
    public class ScopeSwitchInfo
    {

        private ScopeSwitchType mSwitchType;
        private string mScopeName;

        /// <summary>
        /// The scope name becomes an empty string rather than null, so ToString yields the switch
        /// kind followed by a single space.
        /// </summary>
        public ScopeSwitchInfo(ScopeSwitchType newSwitchType)
        {
            mSwitchType = newSwitchType;
            mScopeName = "";
        }

        public ScopeSwitchInfo(ScopeSwitchType newSwitchType, string newScopeName)
        {
            mSwitchType = newSwitchType;
            mScopeName = newScopeName;
        }

        public string ScopeName
        {
            get
            {
                return mScopeName;
            }
        }

        public ScopeSwitchType SwitchType
        {
            get
            {
                return mSwitchType;
            }
            set
            {
                mSwitchType = value;
            }
        }

        /// <summary>
        /// Neither constructor sets this list, so it stays null until a caller assigns it.
        /// </summary>
        public ExpressionList SwitchExpressionList
        {
            get;
            set;
        }


        public override string ToString()
        {
            return mSwitchType.ToString() + " " + mScopeName;
        }

    } // end ScopeSwitchInfo

    internal class FunctionScopeSwitchInfo : ScopeSwitchInfo
    {
        private FunctionCall mFuncCall = null;

        /// <summary>
        /// Always uses the ToFunctionCall kind with an empty scope name; the call itself is reached
        /// through Function.
        /// </summary>
        internal FunctionScopeSwitchInfo(FunctionCall funcCall)
            : base(ScopeSwitchType.ToFunctionCall)
        {
            mFuncCall = funcCall;
        }

        internal FunctionCall Function
        {
            get { return mFuncCall; }
        }
    }

    internal class PropertyScopeSwitchInfo : ScopeSwitchInfo
    {
        /// <summary>
        /// The property call text becomes ScopeName under the ToProperty kind.
        /// </summary>
        internal PropertyScopeSwitchInfo(string propCall,
                                         bool isStatic)
            : base(ScopeSwitchType.ToProperty, propCall)
        {
            IsStaticProperty = isStatic;
        }

        internal bool IsStaticProperty
        {
            get;
            set;
        }


    }
}
