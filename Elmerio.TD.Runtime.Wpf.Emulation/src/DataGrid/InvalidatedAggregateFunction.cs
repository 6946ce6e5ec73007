/*
 * Aggregate whose expression is always the constant string "--", ignoring the rows, so a
 * placeholder shows instead of a result.
 */
using System.Linq.Expressions;
using Telerik.Windows.Data;

namespace Elmerio.TD.Runtime.Wpf.Emulation.DataGrid
{
    public class InvalidatedAggregateFunction : AggregateFunction
    {
        public override Expression CreateAggregateExpression(Expression enumerableExpression)
        {
            return Expression.Constant("--");
        }
    }
}
