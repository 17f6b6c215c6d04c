using System;
using System.IO;
using System.Linq;
using System.Text;
using CloudServers;
using nsoftware.IPWorksCloud;
using Xunit;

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

    /// <summary>
    /// Steps and checks the provider tests share.
    /// </summary>
    internal static class CloudJobs
    {
        /// <summary>Makes the top-level folder (bucket, container), goes into it and uploads a.txt ("hello").</summary>
        public static Cloudstorage Seed(Cloudstorage cloud, string folder)
        {
            cloud.MakeDirectory("/" + folder);
            cloud.RemotePath = "/" + folder;
            cloud.LocalFile = Files.Temp("hello");
            cloud.RemoteFile = "a.txt";
            cloud.Upload();
            return cloud;
        }

        /// <summary>The listing of RemotePath as "name:size" and "name/" (a trailing slash of a name left out unless kept), sorted.</summary>
        public static string[] List(Cloudstorage cloud, bool keepSlash = false)
        {
            cloud.RemoteFile = "";
            cloud.ListDirectory();
            return cloud.DirList.Select(e => (keepSlash ? e.FileName : e.FileName.TrimEnd('/')) + (e.IsDir ? "/" : ":" + e.FileSize)).OrderBy(n => n).ToArray();
        }

        /// <summary>On a seeded folder: uploads a stream, lists with events, downloads whole, resumed at StartByte and to a stream.</summary>
        public static void Transfers(Cloudstorage cloud)
        {
            cloud.RemoteFile = "s.txt";
            cloud.SetUploadStream(Files.Stream("from a stream"));
            cloud.Upload();
            int events = 0;
            cloud.OnDirList += (sender, e) => events++;
            Assert.Equal(new[] { "a.txt:5", "s.txt:13" }, List(cloud));
            Assert.Equal(2, events);

            cloud.RemoteFile = "a.txt";
            cloud.LocalFile = Files.Temp(null);
            cloud.Download();
            Assert.Equal("hello", File.ReadAllText(cloud.LocalFile));
            cloud.LocalFile = Files.Temp("he");
            cloud.StartByte = 2;
            cloud.Download();
            Assert.Equal("hello", File.ReadAllText(cloud.LocalFile));

            MemoryStream received = new MemoryStream();
            cloud.SetDownloadStream(received);
            cloud.RemoteFile = "s.txt";
            cloud.StartByte = 0;
            cloud.Download();
            Assert.Equal("from a stream", Encoding.UTF8.GetString(received.ToArray()));
        }

        /// <summary>Uploading "changed" onto the existing RemoteFile a.txt fails with 608 until Overwrite is set.</summary>
        public static void NeedsOverwrite(Cloudstorage cloud)
        {
            cloud.LocalFile = Files.Temp("changed");
            Assert.Equal(608, Assert.Throws<IPWorksCloudException>(() => cloud.Upload()).Code);
            cloud.Overwrite = true;
            cloud.Upload();
            Assert.Equal(new[] { "a.txt:7" }, List(cloud));
        }
    }
}
