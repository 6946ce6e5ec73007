// Stand-in for the Sybase ASE client (outside code): the classes 008 calls; connections take an ODBC connection string and hand the work on to System.Data.Odbc.
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Data.Odbc;
using VendorClientBridge;

namespace Sybase.Data.AseClient
{
    public enum AseDbType { Binary = 1, BigInt, Date, DateTime, Decimal, Integer, VarBinary, VarChar }

    public class AseConnection : BridgeConnection
    {
        protected override DbCommand CreateDbCommand() { return new AseCommand { Connection = this }; }
    }

    public class AseCommand : BridgeCommand
    {
        protected override Exception Translate(OdbcException e) { return new AseException(e); }
        protected override DbParameter CreateDbParameter() { return new AseParameter(); }
    }

    public class AseParameter : BridgeParameter
    {
        public AseDbType AseDbType { get; set; }
    }

    public class AseDataAdapter : BridgeDataAdapter
    {
        public AseDataAdapter() { }
        public AseDataAdapter(AseCommand command) : base(command) { }
    }

    public static class AseCommandBuilder
    {
        public static void DeriveParameters(AseCommand command)
        {
            command.DeriveParameters();
        }
    }

    /// <summary>
    /// Only Message and MessageNumber are kept here. The Sybase error also gives Severity and
    /// State, which this stub leaves out.
    /// </summary>
    public class AseError
    {
        public string Message { get; internal set; }
        public int MessageNumber { get; internal set; }
    }

    public class AseException : DbException
    {
        public List<AseError> Errors { get; } = new List<AseError>();
        public AseException(OdbcException e) : base(e.Message, e)
        {
            foreach (OdbcError err in e.Errors) Errors.Add(new AseError { Message = err.Message, MessageNumber = err.NativeError });
        }
    }
}
