/*
 * Presents a query's rows from the DBPipe server as a forward-only IDataReader over one result
 * set. The constructor takes the first QueryResult that RemoteCommand.ExecuteReader received. Read
 * walks that batch's rows, and when they run out it calls ExecuteFetch through the connection with
 * the batch's reader id. It keeps replacing the batch until one has rows left or carries id 0.
 * Typed getters read the current row through GetValue, which turns null into DBNull, then convert
 * or cast the value.
 */
using System;
using System.Data;
using Elmerio.TD.Runtime.Wcf.Provider.DBPipe;

namespace Elmerio.TD.Runtime.Wcf.Provider
{
    /// <summary>
    /// Reads a query's rows as the DBPipe server sends them: the first rows come with the
    /// query's result, the rest are fetched from the server's reader while its id is not 0.
    /// </summary>
    public class RemoteDataReader : IDataReader
    {
        private readonly RemoteConnection connection;
        /// <summary>
        /// Column metadata is taken once from the first result; the Fields of later batches are not
        /// read.
        /// </summary>
        private readonly Field[] fields;
        private QueryResult batch;
        /// <summary>
        /// The index is -1 before the first Read, so GetValue throws until Read returns true. It
        /// counts rows within the current batch, not within the whole result.
        /// </summary>
        private int rowIndex = -1;

        internal RemoteDataReader(RemoteConnection connection, QueryResult result)
        {
            this.connection = connection;
            batch = result;
            fields = result.Fields ?? new Field[0];
            RecordsAffected = result.RecordsAffected;
        }

        public int Depth
        {
            get { return 0; }
        }

        public bool IsClosed { get; private set; }
        public int RecordsAffected { get; private set; }

        public int FieldCount
        {
            get { return fields.Length; }
        }

        public object this[int i]
        {
            get { return GetValue(i); }
        }

        public object this[string name]
        {
            get { return GetValue(GetOrdinal(name)); }
        }

        public bool Read()
        {
            if (IsClosed) return false;
            rowIndex++;
            // This is a loop because a fetched batch may hold no rows, and each fetch resets the
            // index to 0. Example: if the first batch has 100 rows and reader id 7, the 101st Read
            // fetches from reader 7 and lands on that batch's row 0.
            while (batch.Rows == null || rowIndex >= batch.Rows.Length)
            {
                // A zero id means the server has no more rows. The index then stays past the end
                // of the last batch.
                if (batch.ReaderId == 0) return false;
                int readerId = batch.ReaderId;
                batch = connection.Invoke(c => c.ExecuteFetch(readerId));
                rowIndex = 0;
            }
            return true;
        }

        public bool NextResult()
        {
            return false;
        }

        public void Close()
        {
            // Only the flag is set and nothing goes to the server. Read returns false afterwards,
            // but the current row's values can still be read.
            IsClosed = true;
        }

        public void Dispose()
        {
            Close();
        }

        public DataTable GetSchemaTable()
        {
            DataTable schema = new DataTable("SchemaTable");
            schema.Columns.Add("ColumnName", typeof(string));
            schema.Columns.Add("ColumnOrdinal", typeof(int));
            schema.Columns.Add("DataType", typeof(Type));
            // Adds one schema row per field, with its name, position and resolved type.
            for (int i = 0; i < fields.Length; i++) schema.Rows.Add(fields[i].Name, i, GetFieldType(i));
            return schema;
        }

        public string GetName(int i)
        {
            return fields[i].Name;
        }

        public int GetOrdinal(string name)
        {
            // A case-insensitive linear search that returns the first match, so for a repeated
            // column name the earlier column wins.
            for (int i = 0; i < fields.Length; i++)
                if (string.Equals(fields[i].Name, name, StringComparison.OrdinalIgnoreCase)) return i;
            throw new IndexOutOfRangeException(name);
        }

        public string GetDataTypeName(int i)
        {
            return fields[i].DataTypeName;
        }

        public Type GetFieldType(int i)
        {
            // The server sends the type as a name string. A name that Type.GetType cannot resolve
            // gives object rather than null; for example, "System.Int32" resolves to int.
            return Type.GetType(fields[i].DataType) ?? typeof(object);
        }

        public object GetValue(int i)
        {
            // A null from the server stands for SQL NULL and becomes DBNull.Value, which is what
            // IsDBNull tests for.
            return batch.Rows[rowIndex].Values[i] ?? DBNull.Value;
        }

        public int GetValues(object[] values)
        {
            // Copies as many values as the shorter of the array and the column count. For example,
            // 5 slots and 3 columns copy 3 values and return 3.
            int count = Math.Min(values.Length, fields.Length);
            for (int i = 0; i < count; i++) values[i] = GetValue(i);
            return count;
        }

        public bool IsDBNull(int i)
        {
            return GetValue(i) is DBNull;
        }

        public bool GetBoolean(int i) { return Convert.ToBoolean(GetValue(i)); }
        public byte GetByte(int i) { return Convert.ToByte(GetValue(i)); }
        public char GetChar(int i) { return Convert.ToChar(GetValue(i)); }
        public DateTime GetDateTime(int i) { return Convert.ToDateTime(GetValue(i)); }
        public decimal GetDecimal(int i) { return Convert.ToDecimal(GetValue(i)); }
        public double GetDouble(int i) { return Convert.ToDouble(GetValue(i)); }
        public float GetFloat(int i) { return Convert.ToSingle(GetValue(i)); }
        public Guid GetGuid(int i) { return (Guid)GetValue(i); }
        public short GetInt16(int i) { return Convert.ToInt16(GetValue(i)); }
        public int GetInt32(int i) { return Convert.ToInt32(GetValue(i)); }
        public long GetInt64(int i) { return Convert.ToInt64(GetValue(i)); }
        public string GetString(int i) { return Convert.ToString(GetValue(i)); }

        public long GetBytes(int i, long fieldOffset, byte[] buffer, int bufferoffset, int length)
        {
            return CopyArray((byte[])GetValue(i), fieldOffset, buffer, bufferoffset, length);
        }

        public long GetChars(int i, long fieldoffset, char[] buffer, int bufferoffset, int length)
        {
            return CopyArray(GetString(i).ToCharArray(), fieldoffset, buffer, bufferoffset, length);
        }

        public IDataReader GetData(int i)
        {
            throw new NotSupportedException();
        }

        private static long CopyArray<T>(T[] source, long offset, T[] buffer, int bufferOffset, int length)
        {
            // A null buffer asks for the field's full length, which is returned without copying.
            if (buffer == null) return source.Length;
            // Copies what remains after the offset, capped by length and clamped at 0. For
            // example, 10 source items at offset 8 with length 5 copy 2.
            int count = (int)Math.Max(0, Math.Min(length, source.Length - offset));
            Array.Copy(source, offset, buffer, bufferOffset, count);
            return count;
        }
    }
}
