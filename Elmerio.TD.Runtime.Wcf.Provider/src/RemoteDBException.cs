using System;
using System.Data.Common;

namespace Elmerio.TD.Runtime.Wcf.Provider
{
    /// <summary>A database error the DBPipe server reported; ErrorCode is the database's native error number.</summary>
    [Serializable]
    public class RemoteDBException : DbException
    {
        public RemoteDBException(string message, int errorCode) : base(message, errorCode)
        {
        }
    }
}
