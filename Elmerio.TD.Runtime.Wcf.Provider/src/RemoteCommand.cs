/*
 * Runs SQL on the DBPipe server through the owning RemoteConnection. Each execute method turns the
 * parameter collection into proxy parameters and makes one Invoke call with the text, the timeout
 * and the command type as an integer. Non-queries and scalars then copy output values back from
 * the proxies the server returns. Queries wrap the first returned batch in a RemoteDataReader,
 * which fetches any further rows itself. Connection must hold an open RemoteConnection before any
 * execute call.
 */
using System.Data;

namespace Elmerio.TD.Runtime.Wcf.Provider
{
    /// <summary>A command that the DBPipe server executes on the remote connection's database.</summary>
    public class RemoteCommand : IDbCommand
    {
        private readonly RemoteParameterCollection parameters = new RemoteParameterCollection();

        public RemoteCommand()
        {
            CommandTimeout = 30;
            CommandType = CommandType.Text;
        }

        public string CommandText { get; set; }
        public int CommandTimeout { get; set; }
        public CommandType CommandType { get; set; }
        public IDbConnection Connection { get; set; }
        public IDbTransaction Transaction { get; set; }
        public UpdateRowSource UpdatedRowSource { get; set; }

        public IDataParameterCollection Parameters
        {
            get { return parameters; }
        }

        /// <summary>
        /// The cast throws InvalidCastException when Connection holds another IDbConnection type.
        /// An unset Connection gives null here.
        /// </summary>
        private RemoteConnection RemoteConnection
        {
            get { return (RemoteConnection)Connection; }
        }

        /// <summary>The server prepares each statement when it runs it.</summary>
        public void Prepare()
        {
        }

        public void Cancel()
        {
        }

        public IDbDataParameter CreateParameter()
        {
            return new RemoteDbParameter();
        }

        public int ExecuteNonQuery()
        {
            var proxies = parameters.ToProxies();
            // The proxies are passed by ref so the server can hand them back with output values.
            // TakeOutputValues then matches them to the parameters by position.
            int count = RemoteConnection.Invoke(c => c.ExecuteNonQuery(CommandText, ref proxies, CommandTimeout, (int)CommandType));
            parameters.TakeOutputValues(proxies);
            return count;
        }

        public object ExecuteScalar()
        {
            var proxies = parameters.ToProxies();
            object value = RemoteConnection.Invoke(c => c.ExecuteScalar(CommandText, ref proxies, CommandTimeout, (int)CommandType));
            parameters.TakeOutputValues(proxies);
            return value;
        }

        public IDataReader ExecuteReader()
        {
            return ExecuteReader(CommandBehavior.Default);
        }

        public IDataReader ExecuteReader(CommandBehavior behavior)
        {
            // Here the proxies go by value and are not read back, so output parameters keep their
            // old values after a query.
            var result = RemoteConnection.Invoke(c => c.ExecuteQuery(CommandText, parameters.ToProxies(), CommandTimeout, (int)CommandType));
            return new RemoteDataReader(RemoteConnection, result);
        }

        public void Dispose()
        {
        }
    }
}
