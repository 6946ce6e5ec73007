// Stand-in for the SQLBase .NET client (outside code): the classes 008 calls; connections take an ODBC connection string and hand the work on to System.Data.Odbc. The SQLBase-only calls (session parameters, stored commands, plans, server directory) keep their state in this process, as no SQLBase server can be had.
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Data.Odbc;
using VendorClientBridge;

namespace Gupta.SQLBase.Data
{
    public enum SQLBaseDbType { Binary = 1, DateTime, Decimal, Int64, VarChar }

    public class SQLBaseConnection : BridgeConnection
    {
        internal readonly Dictionary<long, byte[]> SessionParameters = new Dictionary<long, byte[]>();
        internal readonly Dictionary<string, string> StoredCommands = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        protected override DbCommand CreateDbCommand() { return new SQLBaseCommand { Connection = this }; }
    }

    public class SQLBaseCommand : BridgeCommand
    {
        protected override Exception Translate(OdbcException e)
        {
            return new SQLBaseException(e.Message, e.Errors.Count > 0 ? e.Errors[0].NativeError : 0, e);
        }

        public SQLBaseCommandExtensions GetCommandExtensions() { return new SQLBaseCommandExtensions(this); }

        private SQLBaseConnection Session
        {
            get
            {
                var conn = Connection as SQLBaseConnection;
                if (conn == null) throw new SQLBaseException("The command has no SQLBase connection.", 0, null);
                return conn;
            }
        }

        public void GetSQLBaseParameter(long parameter, byte[] buffer, ref int length)
        {
            byte[] value;
            if (!Session.SessionParameters.TryGetValue(parameter, out value)) value = new byte[0];
            Array.Copy(value, buffer, Math.Min(value.Length, buffer.Length));
            length = Math.Min(value.Length, buffer.Length);
        }

        public void SetSQLBaseParameter(long parameter, byte[] buffer, int length)
        {
            var value = new byte[length];
            Array.Copy(buffer, value, length);
            Session.SessionParameters[parameter] = value;
        }

        internal Dictionary<string, string> StoredCommands { get { return Session.StoredCommands; } }
    }

    public class SQLBaseCommandExtensions
    {
        private readonly SQLBaseCommand command;
        internal SQLBaseCommandExtensions(SQLBaseCommand command) { this.command = command; }

        public void SqlStore(string name, string text) { command.StoredCommands[name] = text; }

        /// <summary>Plans come from the SQLBase optimizer, which the stand-in does not have.</summary>
        public void SQLGetExecutionPlan(ref string plan, int length)
        {
            throw new SQLBaseException("Execution plans need a SQLBase server.", 0, null);
        }

        /// <summary>Lists the databases of a SQLBase server; the stand-in reaches none.</summary>
        public List<string> SqlGetDatabasesForServer(string serverName)
        {
            throw new SQLBaseException("Cannot reach SQLBase server " + serverName + ".", 0, null);
        }
    }

    public class SQLBaseParameter : BridgeParameter
    {
        public SQLBaseDbType SQLBaseDbType { get; set; }
    }

    public class SQLBaseDataAdapter : BridgeDataAdapter
    {
        public SQLBaseDataAdapter() { }
        public SQLBaseDataAdapter(SQLBaseCommand command) : base(command) { }
    }

    public class SQLBaseException : DbException
    {
        public SQLBaseException(string message, int errorCode, Exception inner) : base(message, inner) { HResult = errorCode; }
    }
}
