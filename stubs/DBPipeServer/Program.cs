// Stand-in for the DBPipe server (outside code): hosts DBPipeServer on NetTcpBinding at the given address or the client's default on this machine.
using System;
using System.ServiceModel;
using System.Threading;
using Elmerio.TD.Runtime.Wcf.Provider;
using Elmerio.TD.Runtime.Wcf.Provider.DBPipe;

namespace DBPipeServer
{
    public static class Program
    {
        /// <summary>Opens the server at the address; Close the host to stop it.</summary>
        public static ServiceHost Start(string address)
        {
            ServiceHost host = new ServiceHost(typeof(DBPipeServer));
            host.AddServiceEndpoint(typeof(IDBPipeServer), new NetTcpBinding(SecurityMode.None) { MaxReceivedMessageSize = int.MaxValue }, address);
            host.Open();
            return host;
        }

        public static void Main(string[] args)
        {
            string address = args.Length > 0 ? args[0] : RemoteConnection.DefaultAddress;
            Start(address);
            Console.WriteLine("DBPipe server listening on " + address);
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
