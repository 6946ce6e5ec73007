namespace Elmerio.TD.Runtime.Wcf.Provider.DBPipe {
    
    
    [System.Runtime.Serialization.DataContractAttribute(Name="ProviderType", Namespace="http://schemas.datacontract.org/2004/07/Elmerio.TD.Runtime.Wcf.Server")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "3.0.0.0")]
    public enum ProviderType {
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Oracle,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        SQLServer,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        SQLBase,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Informix,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Sybase,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Odbc,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        OleDb,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        SQLBaseProxied,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        None,
    }
    
    [System.Runtime.Serialization.DataContractAttribute(Name="ProxyParameter", Namespace="http://schemas.datacontract.org/2004/07/Elmerio.TD.Runtime.Wcf.Server")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "3.0.0.0")]
    public partial class ProxyParameter : System.Runtime.Serialization.IExtensibleDataObject {
        
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ParameterName { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int DbType { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int Direction { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int Size { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public byte Precision { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public byte Scale { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public object Value { get; set; }
    }
    
    [System.Runtime.Serialization.DataContractAttribute(Name="Field", Namespace="http://schemas.datacontract.org/2004/07/Elmerio.TD.Runtime.Wcf.Server")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "3.0.0.0")]
    public partial class Field : System.Runtime.Serialization.IExtensibleDataObject {
        
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Name { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string DataType { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string DataTypeName { get; set; }
    }
    
    [System.Runtime.Serialization.DataContractAttribute(Name="Row", Namespace="http://schemas.datacontract.org/2004/07/Elmerio.TD.Runtime.Wcf.Server")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "3.0.0.0")]
    public partial class Row : System.Runtime.Serialization.IExtensibleDataObject {
        
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public object[] Values { get; set; }
    }
    
    [System.Runtime.Serialization.DataContractAttribute(Name="QueryResult", Namespace="http://schemas.datacontract.org/2004/07/Elmerio.TD.Runtime.Wcf.Server")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "3.0.0.0")]
    public partial class QueryResult : System.Runtime.Serialization.IExtensibleDataObject {
        
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public Field[] Fields { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public Row[] Rows { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int ReaderId { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int RecordsAffected { get; set; }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(ConfigurationName="DBPipe.IDBPipeServer", SessionMode=System.ServiceModel.SessionMode.Required)]
    public interface IDBPipeServer {
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IDBPipeServer/Init", ReplyAction="http://tempuri.org/IDBPipeServer/InitResponse")]
        bool Init(string connectionString, ProviderType type);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IDBPipeServer/OpenConnection", ReplyAction="http://tempuri.org/IDBPipeServer/OpenConnectionResponse")]
        void OpenConnection();
        
        [System.ServiceModel.OperationContractAttribute(IsOneWay=true, Action="http://tempuri.org/IDBPipeServer/CloseConnection")]
        void CloseConnection();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IDBPipeServer/ExecuteNonQuery", ReplyAction="http://tempuri.org/IDBPipeServer/ExecuteNonQueryResponse")]
        int ExecuteNonQuery(string statement, ref ProxyParameter[] parameters, int commandTimeout, int commandType);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IDBPipeServer/ExecuteScalar", ReplyAction="http://tempuri.org/IDBPipeServer/ExecuteScalarResponse")]
        [System.ServiceModel.ServiceKnownType(typeof(string[]))]
        [System.ServiceModel.ServiceKnownType(typeof(ProxyParameter[]))]
        [System.ServiceModel.ServiceKnownType(typeof(Field))]
        [System.ServiceModel.ServiceKnownType(typeof(decimal[]))]
        [System.ServiceModel.ServiceKnownType(typeof(bool[]))]
        [System.ServiceModel.ServiceKnownType(typeof(char[]))]
        [System.ServiceModel.ServiceKnownType(typeof(System.DateTime[]))]
        [System.ServiceModel.ServiceKnownType(typeof(ProviderType))]
        [System.ServiceModel.ServiceKnownType(typeof(ProxyParameter))]
        [System.ServiceModel.ServiceKnownType(typeof(QueryResult))]
        [System.ServiceModel.ServiceKnownType(typeof(Row[]))]
        [System.ServiceModel.ServiceKnownType(typeof(Row))]
        [System.ServiceModel.ServiceKnownType(typeof(Field[]))]
        object ExecuteScalar(string statement, ref ProxyParameter[] parameters, int commandTimeout, int commandType);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IDBPipeServer/ExecuteQuery", ReplyAction="http://tempuri.org/IDBPipeServer/ExecuteQueryResponse")]
        QueryResult ExecuteQuery(string query, ProxyParameter[] parameters, int commandTimeout, int commandType);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IDBPipeServer/ExecuteFetch", ReplyAction="http://tempuri.org/IDBPipeServer/ExecuteFetchResponse")]
        QueryResult ExecuteFetch(int readerId);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IDBPipeServer/GetBlob", ReplyAction="http://tempuri.org/IDBPipeServer/GetBlobResponse")]
        bool GetBlob(out byte[] blob, long blobId);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IDBPipeServer/SetBlobAll", ReplyAction="http://tempuri.org/IDBPipeServer/SetBlobAllResponse")]
        long SetBlobAll(byte[] blob);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IDBPipeServer/SetBlob", ReplyAction="http://tempuri.org/IDBPipeServer/SetBlobResponse")]
        long SetBlob(long blobId, byte[] blob);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IDBPipeServer/BeginTransaction", ReplyAction="http://tempuri.org/IDBPipeServer/BeginTransactionResponse")]
        void BeginTransaction(int isolationLevel);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IDBPipeServer/Commit", ReplyAction="http://tempuri.org/IDBPipeServer/CommitResponse")]
        void Commit();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IDBPipeServer/Rollback", ReplyAction="http://tempuri.org/IDBPipeServer/RollbackResponse")]
        void Rollback();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IDBPipeServer/ServerVersion", ReplyAction="http://tempuri.org/IDBPipeServer/ServerVersionResponse")]
        string ServerVersion();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IDBPipeServer/State", ReplyAction="http://tempuri.org/IDBPipeServer/StateResponse")]
        int State();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IDBPipeServer/DeriveParameters", ReplyAction="http://tempuri.org/IDBPipeServer/DeriveParametersResponse")]
        ProxyParameter[] DeriveParameters(string commandText);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IDBPipeServer/SqlStore", ReplyAction="http://tempuri.org/IDBPipeServer/SqlStoreResponse")]
        int SqlStore(string name, string statement);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IDBPipeServer/GetLastError", ReplyAction="http://tempuri.org/IDBPipeServer/GetLastErrorResponse")]
        bool GetLastError(out string message, out int errCode);
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")]
    public interface IDBPipeServerChannel : IDBPipeServer, System.ServiceModel.IClientChannel {
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")]
    public partial class DBPipeServerClient : System.ServiceModel.ClientBase<IDBPipeServer>, IDBPipeServer {
        
        public DBPipeServerClient() {
        }
        
        public DBPipeServerClient(string endpointConfigurationName) : 
                base(endpointConfigurationName) {
        }
        
        public DBPipeServerClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }
        
        public bool Init(string connectionString, ProviderType type) {
            return base.Channel.Init(connectionString, type);
        }
        
        public void OpenConnection() {
            base.Channel.OpenConnection();
        }
        
        public void CloseConnection() {
            base.Channel.CloseConnection();
        }
        
        public int ExecuteNonQuery(string statement, ref ProxyParameter[] parameters, int commandTimeout, int commandType) {
            return base.Channel.ExecuteNonQuery(statement, ref parameters, commandTimeout, commandType);
        }
        
        public object ExecuteScalar(string statement, ref ProxyParameter[] parameters, int commandTimeout, int commandType) {
            return base.Channel.ExecuteScalar(statement, ref parameters, commandTimeout, commandType);
        }
        
        public QueryResult ExecuteQuery(string query, ProxyParameter[] parameters, int commandTimeout, int commandType) {
            return base.Channel.ExecuteQuery(query, parameters, commandTimeout, commandType);
        }
        
        public QueryResult ExecuteFetch(int readerId) {
            return base.Channel.ExecuteFetch(readerId);
        }
        
        public bool GetBlob(out byte[] blob, long blobId) {
            return base.Channel.GetBlob(out blob, blobId);
        }
        
        public long SetBlobAll(byte[] blob) {
            return base.Channel.SetBlobAll(blob);
        }
        
        public long SetBlob(long blobId, byte[] blob) {
            return base.Channel.SetBlob(blobId, blob);
        }
        
        public void BeginTransaction(int isolationLevel) {
            base.Channel.BeginTransaction(isolationLevel);
        }
        
        public void Commit() {
            base.Channel.Commit();
        }
        
        public void Rollback() {
            base.Channel.Rollback();
        }
        
        public string ServerVersion() {
            return base.Channel.ServerVersion();
        }
        
        public int State() {
            return base.Channel.State();
        }
        
        public ProxyParameter[] DeriveParameters(string commandText) {
            return base.Channel.DeriveParameters(commandText);
        }
        
        public int SqlStore(string name, string statement) {
            return base.Channel.SqlStore(name, statement);
        }
        
        public bool GetLastError(out string message, out int errCode) {
            return base.Channel.GetLastError(out message, out errCode);
        }
    }
}
