using System;
using System.IO;
using System.Text;
using CloudHttpServers;
using nsoftware.IPWorksCloud;
using Xunit;

namespace AppTests
{
    /// <summary>
    /// The seven jobs on Box and Azure Files through the component, against the stand-ins.
    /// </summary>
    public sealed class BoxAndAzureFilesTests : IDisposable
    {
        private const string AzureKey = "c3RhbmQtaW4ga2V5IGZvciB0aGUgdGVzdHM=";
        private readonly BoxServer box = new BoxServer("box-token");
        private readonly AzureFilesServer files = new AzureFilesServer("acct", AzureKey);

        public void Dispose()
        {
            box.Dispose();
            files.Dispose();
        }

        /// <summary>
        /// A component on the provider's stand-in, with "/top" made (a Box folder, an Azure share).
        /// </summary>
        private Cloudstorage Connect(CloudstorageServiceProviders provider)
        {
            Cloudstorage cloud = new Cloudstorage();
            cloud.ServiceProvider = provider;
            if (provider == CloudstorageServiceProviders.Box)
            {
                cloud.Authorization = "Bearer box-token";
                cloud.Config("Endpoint=" + box.Url);
            }
            else
            {
                cloud.Account.Account = "acct";
                cloud.Account.AccessKey = AzureKey;
                cloud.Config("URL=" + files.Url);
            }
            cloud.MakeDirectory("/top");
            cloud.ChangeRemotePath("/top");
            return cloud;
        }

        private static void Upload(Cloudstorage cloud, string name, string text)
        {
            cloud.LocalFile = Files.Temp(text);
            cloud.RemoteFile = name;
            cloud.Upload();
        }

        private static string Download(Cloudstorage cloud, string name)
        {
            MemoryStream target = new MemoryStream();
            cloud.RemoteFile = name;
            cloud.SetDownloadStream(target);
            cloud.Download();
            cloud.SetDownloadStream(null);
            return Encoding.UTF8.GetString(target.ToArray());
        }

        [Theory]
        [InlineData(CloudstorageServiceProviders.Box)]
        [InlineData(CloudstorageServiceProviders.AzureFile)]
        public void UploadListAndDownload(CloudstorageServiceProviders provider)
        {
            Cloudstorage cloud = Connect(provider);
            cloud.MakeDirectory("sub");
            Upload(cloud, "a.txt", "first file");

            Assert.Equal(new[] { "a.txt:10", "sub/" }, CloudJobs.List(cloud, true));
            Assert.Equal("first file", Download(cloud, "a.txt"));
        }

        [Theory]
        [InlineData(CloudstorageServiceProviders.Box)]
        [InlineData(CloudstorageServiceProviders.AzureFile)]
        public void DownloadResumesAtStartByte(CloudstorageServiceProviders provider)
        {
            Cloudstorage cloud = Connect(provider);
            Upload(cloud, "a.txt", "0123456789");
            string target = Files.Temp("0123");
            cloud.LocalFile = target;
            cloud.StartByte = 4;
            cloud.Download();

            Assert.Equal("0123456789", File.ReadAllText(target));
        }

        [Theory]
        [InlineData(CloudstorageServiceProviders.Box)]
        [InlineData(CloudstorageServiceProviders.AzureFile)]
        public void UploadOntoAFileReplacesItOnlyWithOverwrite(CloudstorageServiceProviders provider)
        {
            Cloudstorage cloud = Connect(provider);
            Upload(cloud, "a.txt", "old");

            IPWorksCloudException error = Assert.Throws<IPWorksCloudException>(() => Upload(cloud, "a.txt", "new"));
            Assert.Equal(608, error.Code);
            cloud.Overwrite = true;
            Upload(cloud, "a.txt", "newer");
            Assert.Equal("newer", Download(cloud, "a.txt"));
        }

        [Theory]
        [InlineData(CloudstorageServiceProviders.Box)]
        [InlineData(CloudstorageServiceProviders.AzureFile)]
        public void DeleteFileAndRemoveDirectory(CloudstorageServiceProviders provider)
        {
            Cloudstorage cloud = Connect(provider);
            cloud.MakeDirectory("sub");
            Upload(cloud, "a.txt", "text");

            cloud.DeleteFile("a.txt");
            cloud.RemoveDirectory("sub");
            Assert.Empty(CloudJobs.List(cloud, true));
        }

        [Fact]
        public void BoxRenamesUploadsANewVersionAndRemovesAFolderWithItsContents()
        {
            Cloudstorage cloud = Connect(CloudstorageServiceProviders.Box);
            Upload(cloud, "a.txt", "text");
            cloud.RemoteFile = "a.txt";
            cloud.RenameFile("b.txt");
            Assert.Equal(new[] { "b.txt:4" }, CloudJobs.List(cloud, true));
            cloud.Config("NewVersionOnOverwrite=true");
            cloud.Overwrite = true;
            Upload(cloud, "b.txt", "second");
            Assert.Equal("second", Download(cloud, "b.txt"));

            cloud.ChangeRemotePath("/");
            cloud.RemoveDirectory("top");
            Assert.Empty(CloudJobs.List(cloud, true));
        }

        [Fact]
        public void AzureFilesKeepsANonEmptyDirectoryListsSharesAndRefusesAWrongKey()
        {
            Cloudstorage cloud = Connect(CloudstorageServiceProviders.AzureFile);
            cloud.MakeDirectory("sub");
            Upload(cloud, "sub/a.txt", "text");
            Assert.Equal(600, Assert.Throws<IPWorksCloudException>(() => cloud.RemoveDirectory("sub")).Code);
            cloud.RemoteFile = "sub/a.txt";
            Assert.Equal(601, Assert.Throws<IPWorksCloudException>(() => cloud.RenameFile("b.txt")).Code);
            cloud.ChangeRemotePath("/");
            Assert.Equal(new[] { "top/" }, CloudJobs.List(cloud, true));

            cloud.Account.AccessKey = "d3Jvbmcga2V5";
            Assert.Equal(603, Assert.Throws<IPWorksCloudException>(() => CloudJobs.List(cloud, true)).Code);
        }
    }
}
