// Stand-in support (outside code): connection, command, parameter and adapter classes that the vendor client stand-ins derive from; each hands its work on to System.Data.Odbc, so the connection string is an ODBC one.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.Odbc;

namespace VendorClientBridge
{
    public class BridgeConnection : DbConnection
    {
        protected internal readonly OdbcConnection Inner = new OdbcConnection();
        public override string ConnectionString { get { return Inner.ConnectionString; } set { Inner.ConnectionString = value; } }
        public override string Database { get { return Inner.Database; } }
        public override string DataSource { get { return Inner.DataSource; } }
        public override string ServerVersion { get { return Inner.ServerVersion; } }
        public override ConnectionState State { get { return Inner.State; } }
        public override void Open() { Inner.Open(); }
        public override void Close() { Inner.Close(); }
        public override void ChangeDatabase(string databaseName) { Inner.ChangeDatabase(databaseName); }
        protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel) { return Inner.BeginTransaction(isolationLevel); }
        protected override DbCommand CreateDbCommand() { return new BridgeCommand { Connection = this }; }
    }

    public class BridgeCommand : DbCommand
    {
        private readonly OdbcCommand inner = new OdbcCommand();
        private readonly BridgeParameterCollection parameters = new BridgeParameterCollection();
        private DbConnection connection;
        public override string CommandText { get { return inner.CommandText; } set { inner.CommandText = value; } }
        public override int CommandTimeout { get { return inner.CommandTimeout; } set { inner.CommandTimeout = value; } }
        public override CommandType CommandType { get { return inner.CommandType; } set { inner.CommandType = value; } }
        public override bool DesignTimeVisible { get; set; }
        public override UpdateRowSource UpdatedRowSource { get { return inner.UpdatedRowSource; } set { inner.UpdatedRowSource = value; } }
        protected override DbConnection DbConnection
        {
            get { return connection; }
            set { connection = value; inner.Connection = value is BridgeConnection ? ((BridgeConnection)value).Inner : null; }
        }
        protected override DbTransaction DbTransaction { get { return inner.Transaction; } set { inner.Transaction = (OdbcTransaction)value; } }
        protected override DbParameterCollection DbParameterCollection { get { return parameters; } }
        public override void Cancel() { inner.Cancel(); }
        /// <summary>
        /// Prepare does nothing in this stub; the command text reaches the driver only when one of
        /// the Execute methods runs.
        /// </summary>
        public override void Prepare() { }
        protected override DbParameter CreateDbParameter() { return new BridgeParameter(); }

        /// <summary>Turns a driver error into the vendor's exception type.</summary>
        protected virtual Exception Translate(OdbcException e) { return e; }

        /// <summary>
        /// Translate, as defined in this class, hands back the OdbcException unchanged, so errors
        /// reach callers as OdbcException unless a derived command overrides it. Unlike
        /// ExecuteNonQuery and ExecuteScalar, the reader path never calls CopyBack, so output
        /// parameter values stay unset.
        /// </summary>
        protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior)
        {
            try { Bind(); return inner.ExecuteReader(behavior); }
            catch (OdbcException e) { throw Translate(e); }
        }

        public override int ExecuteNonQuery()
        {
            try { Bind(); int n = inner.ExecuteNonQuery(); CopyBack(); return n; }
            catch (OdbcException e) { throw Translate(e); }
        }

        public override object ExecuteScalar()
        {
            try { Bind(); object o = inner.ExecuteScalar(); CopyBack(); return o; }
            catch (OdbcException e) { throw Translate(e); }
        }

        /// <summary>Fills Parameters with those of the stored procedure named by CommandText, read from the database's catalog.</summary>
        public void DeriveParameters()
        {
            OdbcCommandBuilder.DeriveParameters(inner);
            parameters.Clear();
            foreach (OdbcParameter p in inner.Parameters)
            {
                DbParameter derived = CreateDbParameter();
                derived.ParameterName = p.ParameterName;
                derived.DbType = p.DbType;
                derived.Direction = p.Direction;
                // Only name, type, direction and size are copied from the derived ODBC parameters;
                // precision, scale and nullability keep their defaults.
                derived.Size = p.Size;
                parameters.Add(derived);
            }
        }

        private void Bind()
        {
            inner.Parameters.Clear();
            foreach (DbParameter p in parameters)
            {
                var op = new OdbcParameter { ParameterName = p.ParameterName, Direction = p.Direction, Size = p.Size, Value = p.Value ?? DBNull.Value };
                // AnsiString is the zero value of DbType, so for a parameter whose type was never
                // set, or was set to AnsiString, the ODBC parameter takes the type it infers from
                // Value.
                if (p.DbType != DbType.AnsiString) op.DbType = p.DbType;
                inner.Parameters.Add(op);
            }
        }

        private void CopyBack()
        {
            for (int i = 0; i < parameters.Count; i++)
                if (parameters[i].Direction != ParameterDirection.Input) parameters[i].Value = inner.Parameters[i].Value;
        }
    }

    public class BridgeParameter : DbParameter
    {
        public override DbType DbType { get; set; }
        public override ParameterDirection Direction { get; set; } = ParameterDirection.Input;
        public override bool IsNullable { get; set; }
        public override string ParameterName { get; set; } = "";
        public override int Size { get; set; }
        public override string SourceColumn { get; set; } = "";
        public override bool SourceColumnNullMapping { get; set; }
        public override DataRowVersion SourceVersion { get; set; } = DataRowVersion.Current;
        public override object Value { get; set; }
        public override void ResetDbType() { DbType = DbType.AnsiString; }
    }

    public class BridgeParameterCollection : DbParameterCollection
    {
        private readonly List<DbParameter> items = new List<DbParameter>();
        public override int Count { get { return items.Count; } }
        public override object SyncRoot { get { return items; } }
        public override int Add(object value) { items.Add((DbParameter)value); return items.Count - 1; }
        public override void AddRange(Array values) { foreach (object v in values) Add(v); }
        public override void Clear() { items.Clear(); }
        public override bool Contains(object value) { return items.Contains((DbParameter)value); }
        public override bool Contains(string value) { return IndexOf(value) >= 0; }
        public override void CopyTo(Array array, int index) { ((ICollection)items).CopyTo(array, index); }
        public override IEnumerator GetEnumerator() { return items.GetEnumerator(); }
        protected override DbParameter GetParameter(int index) { return items[index]; }
        protected override DbParameter GetParameter(string parameterName) { return items[IndexOf(parameterName)]; }
        public override int IndexOf(object value) { return items.IndexOf((DbParameter)value); }
        public override int IndexOf(string parameterName) { return items.FindIndex(p => string.Equals(p.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase)); }
        public override void Insert(int index, object value) { items.Insert(index, (DbParameter)value); }
        public override void Remove(object value) { items.Remove((DbParameter)value); }
        public override void RemoveAt(int index) { items.RemoveAt(index); }
        public override void RemoveAt(string parameterName) { items.RemoveAt(IndexOf(parameterName)); }
        protected override void SetParameter(int index, DbParameter value) { items[index] = value; }
        protected override void SetParameter(string parameterName, DbParameter value) { items[IndexOf(parameterName)] = value; }
    }

    public class BridgeDataAdapter : DbDataAdapter
    {
        public BridgeDataAdapter() { }
        public BridgeDataAdapter(DbCommand selectCommand) { SelectCommand = selectCommand; }
    }
}
