/*
 * Holds command parameters on the client and converts them to and from the ProxyParameter form the
 * DBPipe server exchanges. A RemoteDbParameter sends its enums as integers and DBNull as null.
 * RemoteParameterCollection finds parameters by case-insensitive name and builds the proxy array
 * in collection order. After a call it copies returned values back by that same position.
 */
using System;
using System.Collections.ObjectModel;
using System.Data;
using Elmerio.TD.Runtime.Wcf.Provider.DBPipe;

namespace Elmerio.TD.Runtime.Wcf.Provider
{
    /// <summary>A parameter of a remote command; it travels to the DBPipe server as a ProxyParameter.</summary>
    public class RemoteDbParameter : IDbDataParameter
    {
        public RemoteDbParameter()
        {
            // Input is the default, so TakeOutputValues leaves such a parameter unchanged.
            Direction = ParameterDirection.Input;
            SourceVersion = DataRowVersion.Current;
        }

        public DbType DbType { get; set; }
        public ParameterDirection Direction { get; set; }
        public bool IsNullable { get; set; }
        public string ParameterName { get; set; }
        public string SourceColumn { get; set; }
        public DataRowVersion SourceVersion { get; set; }
        public object Value { get; set; }
        public byte Precision { get; set; }
        public byte Scale { get; set; }
        public int Size { get; set; }

        internal ProxyParameter ToProxy()
        {
            // Only these fields travel to the server; SourceColumn, SourceVersion and IsNullable
            // stay on the client.
            return new ProxyParameter
            {
                ParameterName = ParameterName,
                DbType = (int)DbType,
                Direction = (int)Direction,
                Size = Size,
                Precision = Precision,
                Scale = Scale,
                Value = Value is DBNull ? null : Value
            };
        }
    }

    /// <summary>The parameters of a remote command, found by position or by name.</summary>
    public class RemoteParameterCollection : Collection<RemoteDbParameter>, IDataParameterCollection
    {
        public object this[string parameterName]
        {
            // An unknown name gives index -1, and the base indexer throws
            // ArgumentOutOfRangeException for it. The setter's cast throws for any value that is
            // not a RemoteDbParameter.
            get { return this[IndexOf(parameterName)]; }
            set { this[IndexOf(parameterName)] = (RemoteDbParameter)value; }
        }

        public bool Contains(string parameterName)
        {
            return IndexOf(parameterName) >= 0;
        }

        public int IndexOf(string parameterName)
        {
            // Returns the first case-insensitive match, or -1 if there is none; for example, "ID"
            // finds a parameter named "id".
            for (int i = 0; i < Count; i++)
                if (string.Equals(this[i].ParameterName, parameterName, StringComparison.OrdinalIgnoreCase)) return i;
            return -1;
        }

        public void RemoveAt(string parameterName)
        {
            // A missing name passes -1 on, which the base RemoteAt rejects with
            // ArgumentOutOfRangeException.
            RemoveAt(IndexOf(parameterName));
        }

        internal ProxyParameter[] ToProxies()
        {
            ProxyParameter[] proxies = new ProxyParameter[Count];
            for (int i = 0; i < Count; i++) proxies[i] = this[i].ToProxy();
            return proxies;
        }

        /// <summary>Copies the values the server sent back into the output parameters.</summary>
        internal void TakeOutputValues(ProxyParameter[] proxies)
        {
            // Pairs proxies with parameters by position and stops at the shorter of the two; a
            // null array changes nothing. Every parameter whose direction is not Input takes the
            // returned value, with null becoming DBNull.Value.
            for (int i = 0; proxies != null && i < proxies.Length && i < Count; i++)
                if (this[i].Direction != ParameterDirection.Input) this[i].Value = proxies[i].Value ?? DBNull.Value;
        }
    }
}
