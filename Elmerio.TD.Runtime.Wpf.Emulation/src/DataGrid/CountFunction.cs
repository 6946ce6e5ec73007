/*
 * Counts the rows whose column colNum is not DBNull by summing 1 per non-null cell: values 5,
 * DBNull, 7 give 2.
 */
using System;
using System.Linq;
using System.Data;
using System.Linq.Expressions;
using Telerik.Windows.Data;

namespace Elmerio.TD.Runtime.Wpf.Emulation.DataGrid
{
    public class CountFunction : AggregateFunction<DataRowView, int>
    {
        public string Value { get; set; }
        public CountFunction(int colNum)
        {
            this.AggregationExpression = rows => rows.Select(dataRow => (this.IsNull(dataRow[colNum])) ? 0 : 1).Sum();
        }

        public bool IsNull(object value)
        {
            return (value == System.DBNull.Value);
        }
    }
}
