// Stand-in for the Informix client (outside code): the classes 008 calls; connections take an ODBC connection string and hand the work on to System.Data.Odbc.
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Data.Odbc;
using VendorClientBridge;

namespace IBM.Data.Informix
{
    public enum IfxType { Blob = 1, DateTime, Decimal, Int8, VarChar }

    public class IfxConnection : BridgeConnection
    {
        protected override DbCommand CreateDbCommand() { return new IfxCommand { Connection = this }; }
    }

    public class IfxCommand : BridgeCommand
    {
        protected override Exception Translate(OdbcException e) { return new IfxException(e); }
    }

    public class IfxParameter : BridgeParameter
    {
        public IfxType IfxType { get; set; }
    }

    public class IfxDataAdapter : BridgeDataAdapter
    {
        public IfxDataAdapter() { }
        public IfxDataAdapter(IfxCommand command) : base(command) { }
    }

    /// <summary>
    /// This stub keeps only Message and NativeError. The IBM error also reports SQLState, which is
    /// not copied from the ODBC error.
    /// </summary>
    public class IfxError
    {
        public string Message { get; internal set; }
        public int NativeError { get; internal set; }
    }

    public class IfxException : DbException
    {
        public List<IfxError> Errors { get; } = new List<IfxError>();
        public IfxException(OdbcException e) : base(e.Message, e)
        {
            foreach (OdbcError err in e.Errors) Errors.Add(new IfxError { Message = err.Message, NativeError = err.NativeError });
        }
    }
}
