/*
 * Each test builds its own Cloudstorage with no server address configured, sets a value or makes a
 * call that should be refused, and asserts the Code of the IPWorksCloudException that results.
 */
using nsoftware.IPWorksCloud;
using Xunit;

namespace AppTests
{
    /// <summary>
    /// The checks the component makes before any request.
    /// </summary>
    public class CloudstorageTests
    {
        [Fact]
        public void Refuses_provider_5()
        {
            Cloudstorage cloud = new Cloudstorage();
            // The setter itself throws, so the assignment is inside the lambda. The expected code
            // is 202.
            Assert.Equal(202, Assert.Throws<IPWorksCloudException>(() => cloud.ServiceProvider = (CloudstorageServiceProviders)5).Code);
        }

        [Fact]
        public void Transfers_need_a_remote_file()
        {
            Cloudstorage cloud = new Cloudstorage { RemotePath = "/bucket", LocalFile = Files.Temp("x") };
            // RemoteFile is never set, while RemotePath and an existing local file are. Upload and
            // then Download must each fail with 604.
            Assert.Equal(604, Assert.Throws<IPWorksCloudException>(() => cloud.Upload()).Code);
            Assert.Equal(604, Assert.Throws<IPWorksCloudException>(() => cloud.Download()).Code);
        }

        [Fact]
        public void Rename_takes_a_name_without_a_path()
        {
            Cloudstorage cloud = new Cloudstorage { ServiceProvider = CloudstorageServiceProviders.Wasabi, RemotePath = "/bucket", RemoteFile = "a.txt" };
            // RemoteFile is a.txt, and the new name holds a slash, so 601 is expected.
            Assert.Equal(601, Assert.Throws<IPWorksCloudException>(() => cloud.RenameFile("sub/b.txt")).Code);
        }

        [Fact]
        public void A_setting_refused_while_the_client_is_set_up_leaves_the_component_free()
        {
            // EncryptionAlgorithm 13 makes RenameFile fail with 202. After it is set back to 0,
            // the same component reaches the name check and gives 601, so the first failure did
            // not leave it stuck.
            Cloudstorage cloud = new Cloudstorage { ServiceProvider = CloudstorageServiceProviders.Wasabi, RemotePath = "/bucket", RemoteFile = "a.txt", EncryptionAlgorithm = 13 };
            Assert.Equal(202, Assert.Throws<IPWorksCloudException>(() => cloud.RenameFile("b.txt")).Code);
            cloud.EncryptionAlgorithm = 0;
            Assert.Equal(601, Assert.Throws<IPWorksCloudException>(() => cloud.RenameFile("sub/b.txt")).Code);
        }

        [Fact]
        public void GoogleStorage_config_sets_and_reads_its_keys_and_storage_class()
        {
            Cloudstorage cloud = new Cloudstorage { ServiceProvider = CloudstorageServiceProviders.GoogleStorage };
            // "Key=value" sets a setting, and the bare key reads it back as a string, so
            // StorageClass set to 1 reads back as "1".
            cloud.Config("AccessKey=GOOG1EXAMPLE");
            cloud.Config("StorageClass=1");
            Assert.Equal("GOOG1EXAMPLE", cloud.Config("AccessKey"));
            Assert.Equal("1", cloud.Config("StorageClass"));
        }
    }
}
