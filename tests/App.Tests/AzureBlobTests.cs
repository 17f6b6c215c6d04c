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
            return CloudJobs.Seed(server.Connect(), test);
        }

        [Fact]
        public void Uploads_lists_and_downloads()
        {
            CloudJobs.Transfers(Container("transfer"));
        }

        [Fact]
        public void Upload_onto_an_existing_file_needs_Overwrite()
        {
            CloudJobs.NeedsOverwrite(Container("overwrite"));
        }

        [Fact]
        public void Uploads_in_blocks_when_block_ids_are_not_encoded()
        {
            Cloudstorage cloud = Container("blocks");
            cloud.Config("SimpleUploadLimit=4");
            cloud.Config("EncodeBlockIds=false");
            cloud.LocalFile = Files.Temp("hello world");
            cloud.RemoteFile = "b.txt";
            cloud.Upload();
            Assert.Equal(new[] { "a.txt:5", "b.txt:11" }, CloudJobs.List(cloud));
        }

        [Fact]
        public void Deletes_a_file_and_refuses_a_rename()
        {
            Cloudstorage cloud = Container("delete");
            Assert.Equal(601, Assert.Throws<IPWorksCloudException>(() => cloud.RenameFile("b.txt")).Code);
            cloud.DeleteFile("a.txt");
            Assert.Empty(CloudJobs.List(cloud));
        }

        [Fact]
        public void Makes_and_removes_directories()
        {
            Cloudstorage cloud = Container("dirs");
            cloud.MakeDirectory("sub");
            Assert.Equal(new[] { "a.txt:5", "sub/" }, CloudJobs.List(cloud));
            cloud.RemoteFile = "implicit/b.txt";
            cloud.Upload();
            cloud.RemoveDirectory("sub");
            cloud.RemoveDirectory("implicit");
            Assert.Equal(new[] { "a.txt:5" }, CloudJobs.List(cloud));

            cloud.RemotePath = "/";
            cloud.RemoveDirectory("dirs");
            Assert.DoesNotContain("dirs/", CloudJobs.List(cloud));
        }
    }
}
