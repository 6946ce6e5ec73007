/*
 * Represents the transaction the DBPipe server holds for a RemoteConnection's session. Commit and
 * Rollback each send one call through the connection's Invoke, and the isolation level is only
 * kept for reading.
 */
using System.Data;

namespace Elmerio.TD.Runtime.Wcf.Provider
{
    /// <summary>The transaction the DBPipe server holds for a remote connection.</summary>
    public class RemoteTransaction : IDbTransaction
    {
        private readonly RemoteConnection connection;

        internal RemoteTransaction(RemoteConnection connection, IsolationLevel isolationLevel)
        {
            this.connection = connection;
            IsolationLevel = isolationLevel;
        }

        public IDbConnection Connection
        {
            get { return connection; }
        }

        public IsolationLevel IsolationLevel { get; private set; }

        public void Commit()
        {
            // The call carries no id for this transaction; it goes to the server as a bare Commit
            // on the connection's session.
            connection.Invoke(c => { c.Commit(); return 0; });
        }

        public void Rollback()
        {
            connection.Invoke(c => { c.Rollback(); return 0; });
        }

        /// <summary>
        /// Nothing is sent to the server here.
        /// </summary>
        public void Dispose()
        {
        }
    }
}
