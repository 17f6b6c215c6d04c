using System;
using System.IO;
using System.Text;
using CloudServers;
using nsoftware.IPWorksCloud;

namespace AppTests
{
    /// <summary>
    /// s3rver on a free loopback port, shared by the tests of one class.
    /// </summary>
    public sealed class S3ServerFixture : IDisposable
    {
        /// <summary>The running server.</summary>
        public readonly CloudServer Server = CloudServer.StartS3();

        /// <summary>A component for the given S3-compatible provider, pointed at the server.</summary>
        public Cloudstorage Connect(CloudstorageServiceProviders provider)
        {
            Cloudstorage cloud = new Cloudstorage { ServiceProvider = provider, Timeout = 30 };
            cloud.Account.AccessKey = CloudServer.S3Key;
            cloud.Account.SecretKey = CloudServer.S3Key;
            cloud.Config("URL=http://127.0.0.1:" + Server.Port);
            cloud.Config("UseVirtualHosting=false");
            return cloud;
        }

        /// <summary>Stops the server.</summary>
        public void Dispose()
        {
            Server.Dispose();
        }
    }

    /// <summary>
    /// Azurite's Blob service on a free loopback port (https), shared by the tests of one class.
    /// </summary>
    public sealed class AzuriteFixture : IDisposable
    {
        /// <summary>The running server.</summary>
        public readonly CloudServer Server = CloudServer.StartAzurite();

        /// <summary>A component for Azure Blob, pointed at the server; it accepts its certificate.</summary>
        public Cloudstorage Connect()
        {
            Cloudstorage cloud = new Cloudstorage { ServiceProvider = CloudstorageServiceProviders.AzureBlob };
            cloud.Account.Account = CloudServer.AzureAccount;
            cloud.Account.AccessKey = CloudServer.AzureKey;
            cloud.Config("Endpoint=.localhost:" + Server.Port);
            cloud.OnSSLServerAuthentication += (sender, e) => e.Accept = true;
            return cloud;
        }

        /// <summary>Stops the server.</summary>
        public void Dispose()
        {
            Server.Dispose();
        }
    }

    /// <summary>
    /// Local files and text for the transfer tests.
    /// </summary>
    internal static class Files
    {
        /// <summary>A new temporary file path, with the given text in the file unless null.</summary>
        public static string Temp(string text)
        {
            string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".txt");
            if (text != null)
            {
                File.WriteAllText(path, text);
            }
            return path;
        }

        /// <summary>A stream over the UTF-8 bytes of the text.</summary>
        public static MemoryStream Stream(string text)
        {
            return new MemoryStream(Encoding.UTF8.GetBytes(text));
        }
    }
}
