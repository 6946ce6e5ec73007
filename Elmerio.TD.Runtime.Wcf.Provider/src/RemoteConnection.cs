/*
 * Opens, uses and closes a database session that the DBPipe server holds over WCF. Open builds a
 * client, then sends Init with the connection string and provider type, then OpenConnection. Every
 * later server call from this class and from its commands, readers and transactions goes through
 * Invoke. Invoke wraps one call in an operation scope that sends and keeps the shared header
 * state. The client field doubles as the open flag: null means closed, and State, Close and Invoke
 * each test it first.
 */
using System;
using System.Configuration;
using System.Data;
using System.Data.Common;
using System.ServiceModel;
using System.ServiceModel.Configuration;
using Elmerio.TD.Runtime.Wcf.Provider.DBPipe;

namespace Elmerio.TD.Runtime.Wcf.Provider
{
    /// <summary>
    /// A database connection carried out by the DBPipe server. The endpoint comes from the
    /// appSetting "DBPipeServerAddress" when set; otherwise from the client section
    /// "DBPipe.IDBPipeServer" when the configuration holds one, or this machine's default address.
    /// </summary>
    public class RemoteConnection : IDbConnection
    {
        public const string DefaultAddress = "net.tcp://127.0.0.1:8524/DBPipeServer";

        private readonly ProviderType providerType;
        private DBPipeServerClient client;

        public RemoteConnection(ProviderType type)
        {
            providerType = type;
        }

        public string ConnectionString { get; set; }

        public int ConnectionTimeout
        {
            get { return 15; }
        }

        public string Database
        {
            get
            {
                // The connection string is parsed anew on each read. For example,
                // "Server=h;Database=saltest" gives saltest, and a string without that key gives
                // an empty string; the builder matches keys case-insensitively.
                DbConnectionStringBuilder builder = new DbConnectionStringBuilder { ConnectionString = ConnectionString };
                object database;
                return builder.TryGetValue("Database", out database) ? database.ToString() : string.Empty;
            }
        }

        public ConnectionState State
        {
            // An open connection asks the server and casts the returned integer to
            // ConnectionState, so the value follows the server's numbering.
            get { return client == null ? ConnectionState.Closed : (ConnectionState)Invoke(c => c.State()); }
        }

        /// <summary>Opens the server's connection; when that fails, the connection stays closed.</summary>
        public void Open()
        {
            // The client is assigned before the calls because Invoke throws while it is null.
            client = CreateClient();
            try
            {
                Invoke(c => c.Init(ConnectionString, providerType));
                Invoke(c => { c.OpenConnection(); return 0; });
            }
            catch
            {
                // The field is cleared before aborting so State reads Closed whatever Abort does.
                // Abort is used instead of Close because a faulted WCF channel throws on Close,
                // and the original exception is rethrown.
                DBPipeServerClient failed = client;
                client = null;
                failed.Abort();
                throw;
            }
        }

        public void Close()
        {
            if (client == null) return;
            // The server session is closed before the channel. If this call throws, client stays
            // set and the connection still counts as open.
            Invoke(c => { c.CloseConnection(); return 0; });
            client.Close();
            client = null;
        }

        public void Dispose()
        {
            Close();
        }

        public IDbTransaction BeginTransaction()
        {
            return BeginTransaction(IsolationLevel.ReadCommitted);
        }

        public IDbTransaction BeginTransaction(IsolationLevel il)
        {
            // The level is sent as its integer value. The returned RemoteTransaction keeps only
            // this connection and the level.
            Invoke(c => { c.BeginTransaction((int)il); return 0; });
            return new RemoteTransaction(this, il);
        }

        public void ChangeDatabase(string databaseName)
        {
            throw new NotSupportedException();
        }

        public IDbCommand CreateCommand()
        {
            return new RemoteCommand { Connection = this };
        }

        /// <summary>Stores a named command on the server's database.</summary>
        public bool SqlStore(string name, string statement)
        {
            // The server answers with an integer; any non-zero value becomes true.
            return Invoke(c => c.SqlStore(name, statement)) != 0;
        }

        /// <summary>
        /// Makes one call to the server with the pending request headers, keeps the response's
        /// headers, and turns a server fault into a RemoteDBException with the server's last error.
        /// </summary>
        internal T Invoke<T>(Func<DBPipeServerClient, T> call)
        {
            // This is the precondition for every server call: Open must have succeeded and Close
            // not yet run.
            if (client == null) throw new InvalidOperationException("The remote connection is not open.");
            try
            {
                // The scope makes OperationContext.Current refer to this client's channel, so the
                // header collections below belong to this call only. The scope ends when the using
                // block exits, including on exceptions.
                using (new OperationContextScope(client.InnerChannel))
                {
                    DbPipeHeaderContainer.HeaderInfo.AddRequestHeaders(OperationContext.Current.OutgoingMessageHeaders);
                    T result = call(client);
                    DbPipeHeaderContainer.HeaderInfo.KeepResponseHeaders(OperationContext.Current.IncomingMessageHeaders);
                    return result;
                }
            }
            catch (FaultException)
            {
                string message;
                int errCode;
                // A fault is answered by a second call, made after the scope has ended, that asks
                // the server for its last message and native error code. A fault in that call is
                // not caught here.
                client.GetLastError(out message, out errCode);
                throw new RemoteDBException(message, errCode);
            }
        }

        private static DBPipeServerClient CreateClient()
        {
            // When the appSetting is present, the client section is not searched and plain net.tcp
            // is bound to that address.
            string address = ConfigurationManager.AppSettings["DBPipeServerAddress"];
            ClientSection section = ConfigurationManager.GetSection("system.serviceModel/client") as ClientSection;
            if (address == null && section != null)
            {
                foreach (ChannelEndpointElement endpoint in section.Endpoints)
                    if (endpoint.Contract == "DBPipe.IDBPipeServer") return new DBPipeServerClient(endpoint.Name);
            }
            // Unsecured TCP with the receive limit raised to int.MaxValue, so large row batches
            // are accepted. Without the appSetting the address is DefaultAddress.
            NetTcpBinding binding = new NetTcpBinding(SecurityMode.None) { MaxReceivedMessageSize = int.MaxValue };
            return new DBPipeServerClient(binding, new EndpointAddress(address ?? DefaultAddress));
        }
    }
}
