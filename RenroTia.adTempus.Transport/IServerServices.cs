/*
 * Declares a session-optional WCF contract for server queries: a ping flag, a string-to-string
 * capabilities map, and a certificate as raw bytes.
 */
using System.Collections.Generic;
using System.ServiceModel;

namespace RenroTia.adTempus.Transport
{
    [ServiceContract(SessionMode = SessionMode.Allowed, Namespace = "http://schemas.example/adTempus/4.0")]
    public interface IServerServices
    {
        [OperationContract]
        Dictionary<string, string> GetCapabilities();        

        [OperationContract]
        bool Ping();

        [OperationContract]
        byte[] GetCertificate();
    }
}
