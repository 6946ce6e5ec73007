/*
 * Aggregate that ignores the rows and returns the current Value string, empty by default; the
 * lambda reads Value when evaluated.
 */
using System.Data;
using System.Linq.Expressions;
using Telerik.Windows.Data;
namespace Elmerio.TD.Runtime.Wpf.Emulation.DataGrid
{
    public class UserDefinedAggregateFunction : AggregateFunction<DataRowView, string>
    {
        public string Value { get; set; }
        public UserDefinedAggregateFunction()
        {
            Value = "";
            this.AggregationExpression = (rows) => Value;
        }
    }
}
