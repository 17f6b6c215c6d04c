/*
 * Runs the component's operations against one local S3-compatible server, shared by the class
 * through S3ServerFixture, for six providers. Bucket creates a bucket named after the test and the
 * provider's enum value, holding a.txt, and most theories hand it to the CloudJobs helpers.
 * TwoPages adds a second object and limits listings to one object per page, so paged listing and
 * removal run over more than one request. Theories that use InlineData leave out a provider where
 * that service behaves otherwise.
 */
using System;
using System.IO;
using System.Text;
using nsoftware.IPWorksCloud;
using Xunit;

namespace AppTests
{
    /// <summary>
    /// The component's operations on the S3-compatible services, against s3rver.
    /// </summary>
    public class S3FamilyTests : IClassFixture<S3ServerFixture>
    {
        /// <summary>The S3-compatible services.</summary>
        public static readonly TheoryData<CloudstorageServiceProviders> Providers = new TheoryData<CloudstorageServiceProviders>
        {
            CloudstorageServiceProviders.AmazonS3, CloudstorageServiceProviders.Wasabi, CloudstorageServiceProviders.DigitalOcean,
            CloudstorageServiceProviders.GoogleStorage, CloudstorageServiceProviders.IBM, CloudstorageServiceProviders.Linode
        };

        private readonly S3ServerFixture server;

        /// <summary>
        /// xUnit passes the one fixture, and so the one server, to every test of the class.
        /// </summary>
        public S3FamilyTests(S3ServerFixture server)
        {
            this.server = server;
        }

        /// <summary>A new bucket named after the test and provider, holding a.txt ("hello").</summary>
        private Cloudstorage Bucket(CloudstorageServiceProviders provider, string test)
        {
            return CloudJobs.Seed(server.Connect(provider), test + "-" + (int)provider);
        }

        /// <summary>A new bucket holding a.txt and b.txt, listed one object a page.</summary>
        private Cloudstorage TwoPages(CloudstorageServiceProviders provider, string test)
        {
            // Seed's "hello" file is still LocalFile, so b.txt is also 5 bytes. MaxObjects=1 then
            // spreads the two objects over two pages.
            Cloudstorage cloud = Bucket(provider, test);
            cloud.RemoteFile = "b.txt";
            cloud.Upload();
            cloud.Config("MaxObjects=1");
            return cloud;
        }

        [Theory]
        [MemberData(nameof(Providers))]
        public void Uploads_lists_and_downloads(CloudstorageServiceProviders provider)
        {
            // Transfers covers a stream upload, a listing with events, a whole download, a
            // download resumed at byte 2 and a download to a stream.
            CloudJobs.Transfers(Bucket(provider, "transfer"));
        }

        [Fact]
        public void Encrypts_on_upload_and_decrypts_on_download()
        {
            Cloudstorage cloud = server.Connect(CloudstorageServiceProviders.AmazonS3);
            // Algorithm 1 with a password encrypts what Upload sends. A Download with the same
            // settings must return the plain "hello".
            cloud.EncryptionAlgorithm = 1;
            cloud.EncryptionPassword = "secret";
            cloud.MakeDirectory("/encrypted");
            cloud.RemotePath = "/encrypted";
            cloud.RemoteFile = "e.txt";
            cloud.SetUploadStream(Files.Stream("hello"));
            cloud.Upload();
            MemoryStream plain = new MemoryStream();
            cloud.SetDownloadStream(plain);
            cloud.Download();
            Assert.Equal("hello", Encoding.UTF8.GetString(plain.ToArray()));
            MemoryStream stored = new MemoryStream();
            cloud.SetDownloadStream(stored);
            // With encryption turned off, the same object is fetched as stored, and those bytes
            // must differ from the plain text.
            cloud.EncryptionAlgorithm = 0;
            cloud.EncryptionPassword = "";
            cloud.Download();
            Assert.NotEqual("hello", Encoding.UTF8.GetString(stored.ToArray()));
        }

        [Theory]
        [MemberData(nameof(Providers))]
        public void Upload_onto_an_existing_file_needs_Overwrite(CloudstorageServiceProviders provider)
        {
            // Bucket leaves RemoteFile as a.txt, which NeedsOverwrite expects.
            CloudJobs.NeedsOverwrite(Bucket(provider, "overwrite"));
        }

        [Theory]
        [MemberData(nameof(Providers))]
        public void Deletes_a_file(CloudstorageServiceProviders provider)
        {
            Cloudstorage cloud = Bucket(provider, "delete");
            // Deleting the only object must leave the bucket listing empty.
            cloud.DeleteFile("a.txt");
            Assert.Empty(CloudJobs.List(cloud));
        }

        [Theory]
        [MemberData(nameof(Providers))]
        public void Makes_and_removes_directories(CloudstorageServiceProviders provider)
        {
            Cloudstorage cloud = Bucket(provider, "dirs");
            cloud.RemoteFile = "";
            // The bucket then holds a.txt and sub, so DirList counts 2.
            cloud.MakeDirectory("sub");
            cloud.ListDirectory();
            Assert.Equal(2, cloud.DirList.Count);
            MemoryStream marker = new MemoryStream();
            cloud.SetDownloadStream(marker);
            // With the trailing slash, the download fetches the directory marker object itself,
            // which must be empty.
            cloud.RemoteFile = "sub/";
            cloud.Download();
            Assert.Equal(0, marker.Length);

            cloud.RemoveDirectory("sub");
            Assert.Equal(new[] { "a.txt:5" }, CloudJobs.List(cloud));
            // a.txt is deleted before the bucket is removed from the root.
            cloud.DeleteFile("a.txt");
            cloud.RemotePath = "/";
            cloud.RemoveDirectory("dirs-" + (int)provider);
            Assert.DoesNotContain("dirs-" + (int)provider + "/", CloudJobs.List(cloud));
        }

        [Theory]
        [InlineData(CloudstorageServiceProviders.AmazonS3)]
        [InlineData(CloudstorageServiceProviders.DigitalOcean)]
        [InlineData(CloudstorageServiceProviders.GoogleStorage)]
        [InlineData(CloudstorageServiceProviders.IBM)]
        [InlineData(CloudstorageServiceProviders.Linode)]
        public void Removing_a_bucket_deletes_every_page_of_it(CloudstorageServiceProviders provider)
        {
            // Both objects sit on separate pages. Removing the bucket from the root must clear
            // them all before the bucket itself is gone. Wasabi is not in this theory.
            Cloudstorage cloud = TwoPages(provider, "pages");
            cloud.RemotePath = "/";
            cloud.RemoveDirectory("pages-" + (int)provider);
            Assert.DoesNotContain("pages-" + (int)provider + "/", CloudJobs.List(cloud));
        }

        [Theory]
        [InlineData(CloudstorageServiceProviders.AmazonS3)]
        [InlineData(CloudstorageServiceProviders.Wasabi)]
        [InlineData(CloudstorageServiceProviders.DigitalOcean)]
        public void A_listing_after_a_failed_one_starts_at_the_first_page(CloudstorageServiceProviders provider)
        {
            Cloudstorage cloud = TwoPages(provider, "relist");
            // b.txt arrives on the second page, so the handler throws only after the first page
            // has been read.
            EventHandler<CloudstorageDirListEventArgs> fail = (sender, e) =>
            {
                if (e.FileName == "b.txt") throw new InvalidOperationException();
            };
            cloud.OnDirList += fail;
            // The exception escapes List because the component does not catch it.
            Assert.Throws<InvalidOperationException>(() => CloudJobs.List(cloud));
            cloud.OnDirList -= fail;
            // With the handler removed, a new listing must give both objects, a.txt from the first
            // page included, rather than carrying on from the failed page.
            Assert.Equal(new[] { "a.txt:5", "b.txt:5" }, CloudJobs.List(cloud));
        }

        [Theory]
        [InlineData(CloudstorageServiceProviders.AmazonS3)]
        [InlineData(CloudstorageServiceProviders.DigitalOcean)]
        [InlineData(CloudstorageServiceProviders.GoogleStorage)]
        [InlineData(CloudstorageServiceProviders.IBM)]
        [InlineData(CloudstorageServiceProviders.Linode)]
        public void Rename_is_refused_where_the_service_has_none(CloudstorageServiceProviders provider)
        {
            Cloudstorage cloud = Bucket(provider, "rename");
            // Wasabi is left out here; CloudstorageTests shows Wasabi reaching its name check with
            // 601 instead.
            Assert.Equal(601, Assert.Throws<IPWorksCloudException>(() => cloud.RenameFile("b.txt")).Code);
        }
    }
}
