// Stand-in for the DBPipe server (outside code): carries out IDBPipeServer for one client session on the local database through System.Data.Odbc.
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Odbc;
using System.ServiceModel;
using Elmerio.TD.Runtime.Wcf.Provider.DBPipe;

namespace DBPipeServer
{
    /// <summary>
    /// One instance a client session: it holds the session's ODBC connection, its transaction and
    /// its open readers. A failed operation keeps the error for GetLastError and faults the call.
    /// </summary>
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.PerSession)]
    public class DBPipeServer : IDBPipeServer
    {
        private const int FetchSize = 100;

        private OdbcConnection connection;
        private OdbcTransaction transaction;
        private readonly Dictionary<int, OdbcDataReader> readers = new Dictionary<int, OdbcDataReader>();
        private int lastReaderId;
        private readonly Dictionary<long, byte[]> blobs = new Dictionary<long, byte[]>();
        private long lastBlobId;
        private string lastMessage;
        private int lastErrorCode;

        public bool Init(string connectionString, ProviderType type)
        {
            return Run(() => { connection = new OdbcConnection(connectionString); return true; });
        }

        public void OpenConnection()
        {
            Run(() => { connection.Open(); return 0; });
        }

        public void CloseConnection()
        {
            foreach (OdbcDataReader reader in readers.Values) reader.Close();
            readers.Clear();
            if (connection != null) connection.Close();
            transaction = null;
        }

        public int ExecuteNonQuery(string statement, ref ProxyParameter[] parameters, int commandTimeout, int commandType)
        {
            ProxyParameter[] proxies = parameters;
            int count = Run(() =>
            {
                OdbcCommand command = CreateCommand(statement, proxies, commandTimeout, commandType);
                int rows = command.ExecuteNonQuery();
                TakeOutputValues(command, proxies);
                return rows;
            });
            return count;
        }

        public object ExecuteScalar(string statement, ref ProxyParameter[] parameters, int commandTimeout, int commandType)
        {
            ProxyParameter[] proxies = parameters;
            return Run(() =>
            {
                OdbcCommand command = CreateCommand(statement, proxies, commandTimeout, commandType);
                object value = command.ExecuteScalar();
                TakeOutputValues(command, proxies);
                return value is DBNull ? null : value;
            });
        }

        public QueryResult ExecuteQuery(string query, ProxyParameter[] parameters, int commandTimeout, int commandType)
        {
            return Run(() =>
            {
                OdbcDataReader reader = CreateCommand(query, parameters, commandTimeout, commandType).ExecuteReader();
                Field[] fields = new Field[reader.FieldCount];
                for (int i = 0; i < fields.Length; i++)
                    fields[i] = new Field { Name = reader.GetName(i), DataType = reader.GetFieldType(i).FullName, DataTypeName = reader.GetDataTypeName(i) };
                readers[++lastReaderId] = reader;
                QueryResult result = Fetch(lastReaderId);
                result.Fields = fields;
                result.RecordsAffected = reader.RecordsAffected;
                return result;
            });
        }

        public QueryResult ExecuteFetch(int readerId)
        {
            return Run(() => Fetch(readerId));
        }

        public bool GetBlob(out byte[] blob, long blobId)
        {
            return blobs.TryGetValue(blobId, out blob);
        }

        public long SetBlobAll(byte[] blob)
        {
            blobs[++lastBlobId] = blob;
            return lastBlobId;
        }

        /// <summary>Appends a piece to a stored blob; blob id 0 starts a new one.</summary>
        public long SetBlob(long blobId, byte[] blob)
        {
            byte[] stored;
            if (blobId == 0 || !blobs.TryGetValue(blobId, out stored)) return SetBlobAll(blob);
            byte[] joined = new byte[stored.Length + blob.Length];
            stored.CopyTo(joined, 0);
            blob.CopyTo(joined, stored.Length);
            blobs[blobId] = joined;
            return blobId;
        }

        public void BeginTransaction(int isolationLevel)
        {
            Run(() => transaction = connection.BeginTransaction((IsolationLevel)isolationLevel));
        }

        public void Commit()
        {
            Run(() => { transaction.Commit(); return transaction = null; });
        }

        public void Rollback()
        {
            Run(() => { transaction.Rollback(); return transaction = null; });
        }

        public string ServerVersion()
        {
            return Run(() => connection.ServerVersion);
        }

        public int State()
        {
            return connection == null ? (int)ConnectionState.Closed : (int)connection.State;
        }

        public ProxyParameter[] DeriveParameters(string commandText)
        {
            return Run(() =>
            {
                OdbcCommand command = CreateCommand(commandText, null, 0, (int)CommandType.StoredProcedure);
                OdbcCommandBuilder.DeriveParameters(command);
                ProxyParameter[] proxies = new ProxyParameter[command.Parameters.Count];
                for (int i = 0; i < proxies.Length; i++)
                {
                    OdbcParameter p = command.Parameters[i];
                    proxies[i] = new ProxyParameter { ParameterName = p.ParameterName, DbType = (int)p.DbType, Direction = (int)p.Direction, Size = p.Size, Precision = p.Precision, Scale = p.Scale };
                }
                return proxies;
            });
        }

        /// <summary>Stores a named command with the database's STORE statement.</summary>
        public int SqlStore(string name, string statement)
        {
            return Run(() => { CreateCommand("STORE " + name + " " + statement, null, 0, (int)CommandType.Text).ExecuteNonQuery(); return 1; });
        }

        public bool GetLastError(out string message, out int errCode)
        {
            message = lastMessage;
            errCode = lastErrorCode;
            return message != null;
        }

        private T Run<T>(Func<T> operation)
        {
            try
            {
                lastMessage = null;
                lastErrorCode = 0;
                return operation();
            }
            catch (Exception e)
            {
                OdbcException odbcError = e as OdbcException;
                lastMessage = e.Message;
                lastErrorCode = odbcError != null && odbcError.Errors.Count > 0 ? odbcError.Errors[0].NativeError : 0;
                throw new FaultException(e.Message);
            }
        }

        private OdbcCommand CreateCommand(string text, ProxyParameter[] parameters, int commandTimeout, int commandType)
        {
            OdbcCommand command = connection.CreateCommand();
            command.CommandText = text;
            command.CommandType = (CommandType)commandType;
            command.CommandTimeout = commandTimeout;
            command.Transaction = transaction;
            foreach (ProxyParameter proxy in parameters ?? new ProxyParameter[0])
            {
                OdbcParameter p = command.CreateParameter();
                p.ParameterName = proxy.ParameterName;
                p.DbType = (DbType)proxy.DbType;
                p.Direction = (ParameterDirection)proxy.Direction;
                if (proxy.Size != 0) p.Size = proxy.Size;
                p.Precision = proxy.Precision;
                p.Scale = proxy.Scale;
                p.Value = proxy.Value ?? DBNull.Value;
                command.Parameters.Add(p);
            }
            return command;
        }

        private static void TakeOutputValues(OdbcCommand command, ProxyParameter[] proxies)
        {
            for (int i = 0; proxies != null && i < proxies.Length; i++)
                if (command.Parameters[i].Direction != ParameterDirection.Input)
                    proxies[i].Value = command.Parameters[i].Value is DBNull ? null : command.Parameters[i].Value;
        }

        /// <summary>The reader's next rows; when it has no more, it is closed and the id is 0.</summary>
        private QueryResult Fetch(int readerId)
        {
            OdbcDataReader reader = readers[readerId];
            List<Row> rows = new List<Row>();
            while (rows.Count < FetchSize && reader.Read())
            {
                object[] values = new object[reader.FieldCount];
                reader.GetValues(values);
                for (int i = 0; i < values.Length; i++) if (values[i] is DBNull) values[i] = null;
                rows.Add(new Row { Values = values });
            }
            if (rows.Count < FetchSize)
            {
                reader.Close();
                readers.Remove(readerId);
                readerId = 0;
            }
            return new QueryResult { Rows = rows.ToArray(), ReaderId = readerId };
        }
    }
}
