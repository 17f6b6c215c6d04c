using System.IO;
using System.Linq;
using System.Text;
using nsoftware.IPWorksCloud;
using Xunit;

namespace AppTests
{
    /// <summary>
    /// The component's operations on Azure Blob, against azurite.
    /// </summary>
    public class AzureBlobTests : IClassFixture<AzuriteFixture>
    {
        private readonly AzuriteFixture server;

        public AzureBlobTests(AzuriteFixture server)
        {
            this.server = server;
        }

        /// <summary>A new container named after the test, holding a.txt ("hello").</summary>
        private Cloudstorage Container(string test)
        {
            Cloudstorage cloud = server.Connect();
            cloud.MakeDirectory("/" + test);
            cloud.RemotePath = "/" + test;
            cloud.LocalFile = Files.Temp("hello");
            cloud.RemoteFile = "a.txt";
            cloud.Upload();
            return cloud;
        }

        private static string[] List(Cloudstorage cloud)
        {
            cloud.RemoteFile = "";
            cloud.ListDirectory();
            return cloud.DirList.Select(e => e.FileName.TrimEnd('/') + (e.IsDir ? "/" : ":" + e.FileSize)).OrderBy(n => n).ToArray();
        }

        [Fact]
        public void Uploads_lists_and_downloads()
        {
            Cloudstorage cloud = Container("transfer");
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

        [Fact]
        public void Upload_onto_an_existing_file_needs_Overwrite()
        {
            Cloudstorage cloud = Container("overwrite");
            cloud.LocalFile = Files.Temp("changed");
            Assert.Equal(608, Assert.Throws<IPWorksCloudException>(() => cloud.Upload()).Code);
            cloud.Overwrite = true;
            cloud.Upload();
            Assert.Equal(new[] { "a.txt:7" }, List(cloud));
        }

        [Fact]
        public void Deletes_a_file_and_refuses_a_rename()
        {
            Cloudstorage cloud = Container("delete");
            Assert.Equal(601, Assert.Throws<IPWorksCloudException>(() => cloud.RenameFile("b.txt")).Code);
            cloud.DeleteFile("a.txt");
            Assert.Empty(List(cloud));
        }

        [Fact]
        public void Makes_and_removes_directories()
        {
            Cloudstorage cloud = Container("dirs");
            cloud.MakeDirectory("sub");
            Assert.Equal(new[] { "a.txt:5", "sub/" }, List(cloud));
            cloud.RemoteFile = "implicit/b.txt";
            cloud.Upload();
            cloud.RemoveDirectory("sub");
            cloud.RemoveDirectory("implicit");
            Assert.Equal(new[] { "a.txt:5" }, List(cloud));

            cloud.RemotePath = "/";
            cloud.RemoveDirectory("dirs");
            Assert.DoesNotContain("dirs/", List(cloud));
        }
    }
}
