// Stand-in for the Oracle data provider (outside code): the classes 008 calls; connections take an ODBC connection string and hand the work on to System.Data.Odbc.
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Data.Odbc;
using VendorClientBridge;

namespace Oracle.DataAccess.Client
{
    public enum OracleDbType { Blob = 1, Date, Decimal, Int64, TimeStamp, Varchar2 }

    public class OracleConnection : BridgeConnection
    {
        protected override DbCommand CreateDbCommand() { return new OracleCommand { Connection = this }; }
    }

    public class OracleCommand : BridgeCommand
    {
        /// <summary>Bytes of a LONG column read with each row; ODBC reads the whole value anyway.</summary>
        public int InitialLONGFetchSize { get; set; }
        protected override Exception Translate(OdbcException e) { return new OracleException(e); }
    }

    public class OracleParameter : BridgeParameter
    {
        public OracleDbType OracleDbType { get; set; }
    }

    public class OracleDataAdapter : BridgeDataAdapter
    {
        public OracleDataAdapter() { }
        public OracleDataAdapter(OracleCommand command) : base(command) { }
    }

    public class OracleError
    {
        public string Message { get; internal set; }
        public int Number { get; internal set; }
    }

    public class OracleException : DbException
    {
        public List<OracleError> Errors { get; } = new List<OracleError>();
        public int Number { get; }
        public OracleException(OdbcException e) : base(e.Message, e)
        {
            foreach (OdbcError err in e.Errors) Errors.Add(new OracleError { Message = err.Message, Number = err.NativeError });
            if (Errors.Count > 0) Number = Errors[0].Number;
        }
    }
}
