/*
 * Integration tests that run the provider end to end against a DBPipe server, hosted in-process at
 * DefaultAddress, and a PostgreSQL database reached through ODBC. The fixture starts the host
 * before the first RemoteConnectionTests test and closes it after the last one. Each test opens
 * its own sessions over that host, and the helpers build commands whose values bind positionally.
 * UnreachableServerTests has no fixture and expects no server at the default address.
 */
using System;
using System.Data;
using System.ServiceModel;
using Elmerio.TD.Runtime.Wcf.Provider;
using Elmerio.TD.Runtime.Wcf.Provider.DBPipe;
using Xunit;

namespace Elmerio.TD.Runtime.Wcf.Provider.Tests
{
    /// <summary>Starts the DBPipe stand-in server at the client's default address for the tests.</summary>
    public sealed class PipeServerFixture : IDisposable
    {
        /// <summary>
        /// The field initializer starts the host when xUnit creates the fixture; Dispose closes it.
        /// </summary>
        private readonly ServiceHost host = DBPipeServer.Program.Start(RemoteConnection.DefaultAddress);

        public void Dispose()
        {
            host.Close();
        }
    }

    /// <summary>The remote connection, command, query/fetch and transactions against the local PostgreSQL (tools/start-db.sh).</summary>
    public class RemoteConnectionTests : IClassFixture<PipeServerFixture>
    {
        /// <summary>
        /// Sent unchanged to the server in Init. The first test also checks the Database key parsed
        /// from it.
        /// </summary>
        private const string PostgreSql = "Driver={PostgreSQL Unicode};Server=127.0.0.1;Port=5432;Database=saltest;Uid=sal;Pwd=sal";

        private static RemoteConnection Open()
        {
            RemoteConnection connection = new RemoteConnection(ProviderType.Odbc) { ConnectionString = PostgreSql };
            connection.Open();
            return connection;
        }

        private static object Scalar(IDbConnection connection, string sql)
        {
            IDbCommand command = connection.CreateCommand();
            command.CommandText = sql;
            return command.ExecuteScalar();
        }

        private static int Execute(IDbConnection connection, string sql, params object[] values)
        {
            IDbCommand command = connection.CreateCommand();
            command.CommandText = sql;
            foreach (object value in values)
            {
                IDbDataParameter parameter = command.CreateParameter();
                // Only int gets its own DbType; every other value is sent as DbType.String. Values
                // bind to the ? markers in the order given.
                parameter.DbType = value is int ? DbType.Int32 : DbType.String;
                parameter.Value = value;
                command.Parameters.Add(parameter);
            }
            return command.ExecuteNonQuery();
        }

        [Fact]
        public void OpenRunsOnTheServerAndCloseEndsTheSession()
        {
            RemoteConnection connection = Open();
            // State asks the server here, while Database is parsed locally from the connection
            // string.
            Assert.Equal(ConnectionState.Open, connection.State);
            Assert.Equal("saltest", connection.Database);
            Assert.Equal("saltest", Scalar(connection, "select current_database()"));
            connection.Close();
            // After Close the client is null, so State answers without a server call.
            Assert.Equal(ConnectionState.Closed, connection.State);
        }

        [Fact]
        public void BoundInsertsAreQueriedBackAcrossFetches()
        {
            using (RemoteConnection connection = Open())
            {
                Execute(connection, "drop table if exists pipe_rows");
                Execute(connection, "create table pipe_rows (id int, name varchar(20))");
                for (int i = 1; i <= 3; i++)
                    Assert.Equal(1, Execute(connection, "insert into pipe_rows values (?, ?)", i, "row " + i));
                // generate_series(4, 250) yields 247 rows, which makes 250 rows with the three
                // bound inserts.
                Assert.Equal(247, Execute(connection, "insert into pipe_rows select g, 'row ' || g from generate_series(4, 250) g"));
                // Ids 249 and 250 exceed 248, so two rows get a NULL name.
                Assert.Equal(2, Execute(connection, "update pipe_rows set name = null where id > ?", 248));

                IDbCommand query = connection.CreateCommand();
                query.CommandText = "select id, name from pipe_rows order by id";
                int count = 0;
                using (IDataReader reader = query.ExecuteReader())
                {
                    Assert.Equal("name", reader.GetName(1));
                    // The ids must arrive as 1 to 250 in order, wherever the server splits its
                    // batches.
                    while (reader.Read())
                    {
                        count++;
                        Assert.Equal(count, reader.GetInt32(0));
                        // Only rows 249 and 250 hold NULL, and IsDBNull sees it because GetValue
                        // maps null to DBNull.
                        Assert.Equal(count > 248, reader.IsDBNull(1));
                    }
                }
                Assert.Equal(250, count);

                DataTable table = new DataTable();
                // The same command runs a second time. The empty table gets its columns from the
                // reader, so id takes the type the server reports.
                Assert.Equal(250, new RemoteDataAdapter(query).Fill(table));
                Assert.Equal(typeof(int), table.Columns["id"].DataType);
                Assert.Equal("row 2", table.Rows[1]["name"]);
                // Row index 249 is id 250, one of the two rows set to NULL.
                Assert.Equal(DBNull.Value, table.Rows[249]["name"]);
            }
        }

        [Fact]
        public void RollbackUndoesAndCommitKeepsTheTransactionsRows()
        {
            using (RemoteConnection connection = Open())
            using (RemoteConnection other = Open())
            {
                Execute(connection, "drop table if exists pipe_tx");
                Execute(connection, "create table pipe_tx (id int)");

                IDbTransaction transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted);
                Execute(connection, "insert into pipe_tx values (?)", 1);
                transaction.Rollback();
                // Convert is used because count comes back as a 64-bit value, and the test
                // compares it as long.
                Assert.Equal(0L, Convert.ToInt64(Scalar(connection, "select count(*) from pipe_tx")));

                transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted);
                Execute(connection, "insert into pipe_tx values (?)", 2);
                // Under read committed, the other session cannot see the uncommitted insert; after
                // Commit it counts one row.
                Assert.Equal(0L, Convert.ToInt64(Scalar(other, "select count(*) from pipe_tx")));
                transaction.Commit();
                Assert.Equal(1L, Convert.ToInt64(Scalar(other, "select count(*) from pipe_tx")));
            }
        }

        [Fact]
        public void DatabaseErrorsArriveAsRemoteDBExceptionAndTheSessionGoesOn()
        {
            using (RemoteConnection connection = Open())
            {
                // The message and native code come from the server's GetLastError. The query that
                // follows on the same connection checks that the session still works.
                RemoteDBException error = Assert.Throws<RemoteDBException>(() => Scalar(connection, "select * from no_such_table"));
                Assert.Contains("no_such_table", error.Message);
                Assert.NotEqual(0, error.ErrorCode);
                Assert.Equal(3, Convert.ToInt32(Scalar(connection, "select 1 + 2")));
            }
        }
    }

    /// <summary>Runs while no DBPipe server listens (the other class's server is up only during its tests).</summary>
    public class UnreachableServerTests
    {
        [Fact]
        public void AFailedOpenLeavesTheConnectionClosed()
        {
            RemoteConnection connection = new RemoteConnection(ProviderType.Odbc) { ConnectionString = "Driver={PostgreSQL Unicode}" };
            // Open throws because nothing listens at the default address. Its catch clears the
            // client, so State answers Closed without a server call.
            Assert.ThrowsAny<Exception>(() => connection.Open());
            Assert.Equal(ConnectionState.Closed, connection.State);
        }
    }
}
