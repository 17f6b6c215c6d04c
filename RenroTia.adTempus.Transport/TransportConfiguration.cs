using System;
using System.ServiceModel;
using System.ServiceModel.Description;

namespace RenroTia.adTempus.Transport
{
    /// <summary>
    /// What the client and the server must set up alike to talk over the contracts: the binding,
    /// the address of each service and the serializer of every operation.
    /// </summary>
    public static class TransportConfiguration
    {
        /// <summary>
        /// The port both ends use unless a setting names another.
        /// </summary>
        public const int DefaultPort = ServiceNames.PortNumber;

        /// <summary>
        /// A session-capable net.tcp binding without transport security, for a server on this
        /// computer, that takes messages of any size.
        /// </summary>
        public static NetTcpBinding CreateBinding()
        {
            return new NetTcpBinding(SecurityMode.None) { MaxReceivedMessageSize = int.MaxValue };
        }

        /// <summary>
        /// The address of the client services on the given host and port.
        /// </summary>
        public static Uri GetClientServicesAddress(string hostName, int port)
        {
            return new Uri("net.tcp://" + hostName + ":" + port + "/" + ServiceNames.ClientServices);
        }

        /// <summary>
        /// Installs the reference-preserving serializer and then the known-assembly resolver on
        /// every operation of the contract; call on both ends before the host opens or the channel
        /// is created.
        /// </summary>
        public static void ApplySerialization(ContractDescription contract)
        {
            ReferencePreservingDataContractSerializerOperationBehavior.SetDataContractSerializerBehavior(contract);
            new KnownAssemblyDataContractResolver().AddToContract(contract);
        }
    }
}
