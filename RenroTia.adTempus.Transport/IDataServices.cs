/*
 * Declares a WCF service contract for moving data to and from a server, keyed by a session ID plus
 * either a file ID or a captured-file OID. Each operation declares a fault contract of type
 * Message, so errors can reach the client as typed faults.
 */
using System.IO;
using System.ServiceModel;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.Transport
{
    [ServiceContract(Namespace = "http://schemas.example/adTempus/4.0")]
    public interface IDataServices
    {
        [OperationContract]
        [FaultContract(typeof(Message))]
        void DisposeData(string sessionID, string fileID);

        [OperationContract]
        [FaultContract(typeof(Message))]
        Stream FetchData(string sessionID, string fileID);

        /// <summary>
        /// A chunked alternative to FetchData: the caller supplies a chunk size and an offset and
        /// gets back a byte array instead of a stream.
        /// </summary>
        [OperationContract]
        [FaultContract(typeof(Message))]
        byte[] FetchDataUsingChunks(string sessionID, string fileID, uint chunkSize, uint offset);

        [OperationContract]
        [FaultContract(typeof(Message))]
        string StoreDataUsingChunks(string sessionID, string fileID, byte[] data);

        [OperationContract]
        [FaultContract(typeof(Message))]
        string StoreData(Stream data);

        [OperationContract]
        [FaultContract(typeof(Message))]
        Stream GetCapturedFileData(string sessionID, OID capturedFileOID);

        [OperationContract]
        [FaultContract(typeof(Message))]
        byte[] GetCapturedFileDataUsingChunks(string sessionID, OID capturedFileOID, uint chunkSize, uint offset);

        [OperationContract]
        [FaultContract(typeof(Message))]
        Stream GetConsoleUpdate(string sessionID);
    }
}
