/*
 * A list of Token objects whose Item method simply returns this[index].
 */
using System.Collections.Generic;

namespace Elmerio.TD.Compiler.Typhoon
{
    public class TokenList : List<Token>
    {
        public Token Item(int index)
        {
            return this[index];
        }
    }
}
