using System;
using System.Data;

namespace Elmerio.TD.Runtime.Wcf.Provider
{
    /// <summary>Fills a DataTable or DataSet with the rows of a remote command's query.</summary>
    public class RemoteDataAdapter
    {
        private readonly IDbCommand command;

        public RemoteDataAdapter(IDbCommand command)
        {
            this.command = command;
        }

        /// <summary>
        /// Adds the query's rows to the table, matching its columns by name and adding those it
        /// lacks; a name the query repeats gets a number, as "id" and "id1".
        /// </summary>
        public int Fill(DataTable dataTable)
        {
            int count = 0;
            using (IDataReader reader = command.ExecuteReader())
            {
                string[] names = new string[reader.FieldCount];
                int[] ordinals = new int[reader.FieldCount];
                for (int i = 0; i < names.Length; i++)
                {
                    names[i] = reader.GetName(i);
                    for (int n = 1; Array.IndexOf(names, names[i], 0, i) >= 0; n++) names[i] = reader.GetName(i) + n;
                    DataColumn column = dataTable.Columns[names[i]] ?? dataTable.Columns.Add(names[i], reader.GetFieldType(i));
                    ordinals[i] = column.Ordinal;
                }
                while (reader.Read())
                {
                    DataRow row = dataTable.NewRow();
                    for (int i = 0; i < ordinals.Length; i++) row[ordinals[i]] = reader.GetValue(i);
                    dataTable.Rows.Add(row);
                    count++;
                }
            }
            return count;
        }

        /// <summary>Fills the data set's table "Table", adding it when the set has none.</summary>
        public int Fill(DataSet dataSet)
        {
            return Fill(dataSet.Tables["Table"] ?? dataSet.Tables.Add("Table"));
        }
    }
}
