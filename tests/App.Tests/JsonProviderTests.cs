/*
 * Runs the component's file operations against five local HTTP servers, one per JSON service, held
 * by JsonServersFixture for the whole test class. Connect builds a new Cloudstorage for one
 * provider and points it at that provider's server, each through its own Config key or Account
 * field. Folder then creates a top-level folder holding a.txt through CloudJobs.Seed. The servers
 * keep their contents between tests of the class, so each folder name joins a test label and the
 * provider's enum value, giving each theory case its own folder. A few tests drive the lower-level
 * request classes or read the server's records directly.
 */
using System;
using System.IO;
using System.Text;
using App.Uploads;
using CloudHttpServers;
using nsoftware.IPWorksCloud;
using Xunit;

namespace AppTests
{
    /// <summary>
    /// The stand-ins of the JSON services (stubs/CloudHttpServers), shared by the tests of one class.
    /// </summary>
    public sealed class JsonServersFixture : IDisposable
    {
        /// <summary>The Google Drive stand-in.</summary>
        public readonly GoogleDriveServer Drive = new GoogleDriveServer();
        /// <summary>The OneDrive (Graph) stand-in.</summary>
        public readonly OneDriveServer OneDrive = new OneDriveServer();
        /// <summary>The Dropbox stand-in.</summary>
        public readonly DropboxServer Dropbox = new DropboxServer();
        /// <summary>The Backblaze B2, accepting one key stand-in.</summary>
        public readonly BackblazeB2Server B2 = new BackblazeB2Server("key-id", "app-key");
        /// <summary>The WebHDFS stand-in.</summary>
        public readonly WebHdfsServer Hdfs = new WebHdfsServer();

        /// <summary>A new component for the provider, pointed at its stand-in.</summary>
        public Cloudstorage Connect(CloudstorageServiceProviders provider)
        {
            // Authorization is given to every provider. The switch adds only what sends each one
            // to its own server.
            Cloudstorage cloud = new Cloudstorage { ServiceProvider = provider, Authorization = "Bearer stand-in" };
            switch (provider)
            {
                // Google Drive is redirected with HostName, while OneDrive and Dropbox use
                // Endpoint.
                case CloudstorageServiceProviders.GoogleDrive:
                    cloud.Config("HostName=" + Drive.Url);
                    break;
                case CloudstorageServiceProviders.OneDrive:
                    cloud.Config("Endpoint=" + OneDrive.Url);
                    break;
                case CloudstorageServiceProviders.Dropbox:
                    cloud.Config("Endpoint=" + Dropbox.Url);
                    break;
                case CloudstorageServiceProviders.BackblazeB2:
                    // The key id and key are the pair the fixture's BackblazeB2Server was built
                    // with. AuthorizeURL sends the authorization call to that server.
                    cloud.Account.ApplicationKeyId = "key-id";
                    cloud.Account.ApplicationKey = "app-key";
                    cloud.Config("AuthorizeURL=" + B2.AuthorizeUrl);
                    break;
                case CloudstorageServiceProviders.HDFS:
                    // HDFS takes the server's full HadoopUrl here.
                    // HadoopURL_may_leave_out_the_WebHDFS_path replaces it with the shorter Url.
                    cloud.Account.HadoopURL = Hdfs.HadoopUrl;
                    break;
            }
            return cloud;
        }

        /// <summary>Stops the servers.</summary>
        public void Dispose()
        {
            // Each server is disposed in turn when xUnit disposes the class fixture.
            Drive.Dispose();
            OneDrive.Dispose();
            Dropbox.Dispose();
            B2.Dispose();
            Hdfs.Dispose();
        }
    }

    /// <summary>
    /// The component's operations on Google Drive, OneDrive, Dropbox, Backblaze B2 and HDFS, each
    /// against its stand-in. A top-level folder is a bucket on B2.
    /// </summary>
    public class JsonProviderTests : IClassFixture<JsonServersFixture>
    {
        /// <summary>The five JSON services.</summary>
        public static readonly TheoryData<CloudstorageServiceProviders> Providers = new TheoryData<CloudstorageServiceProviders>
        {
            CloudstorageServiceProviders.GoogleDrive, CloudstorageServiceProviders.OneDrive, CloudstorageServiceProviders.Dropbox,
            CloudstorageServiceProviders.BackblazeB2, CloudstorageServiceProviders.HDFS
        };

        private readonly JsonServersFixture servers;

        /// <summary>
        /// xUnit passes the single JsonServersFixture instance to every test of the class through
        /// IClassFixture.
        /// </summary>
        public JsonProviderTests(JsonServersFixture servers)
        {
            this.servers = servers;
        }

        /// <summary>A new top-level folder named after the test and provider, holding a.txt ("hello").</summary>
        private Cloudstorage Folder(CloudstorageServiceProviders provider, string test)
        {
            // The suffix is the enum's integer value. GoogleDrive gives "drawing-3" for the label
            // "drawing", as A_Drive_drawing_is_named_with_the_extension_of_its_export_format
            // relies on.
            return CloudJobs.Seed(servers.Connect(provider), test + "-" + (int)provider);
        }

        [Theory]
        [MemberData(nameof(Providers))]
        public void Uploads_lists_and_downloads(CloudstorageServiceProviders provider)
        {
            Cloudstorage cloud = Folder(provider, "transfer");
            // Seed left RemotePath inside the new folder, so s.txt is uploaded next to a.txt.
            cloud.RemoteFile = "s.txt";
            cloud.SetUploadStream(Files.Stream("from a stream"));
            cloud.Upload();
            // The sizes are the UTF-8 byte counts of "hello" (5) and "from a stream" (13).
            Assert.Equal(new[] { "a.txt:5", "s.txt:13" }, CloudJobs.List(cloud));

            cloud.RemoteFile = "a.txt";
            // Files.Temp(null) only makes a path; the file itself comes from Download.
            cloud.LocalFile = Files.Temp(null);
            cloud.Download();
            Assert.Equal("hello", File.ReadAllText(cloud.LocalFile));
            MemoryStream received = new MemoryStream();
            // LocalFile is still set, but the next Download fills this stream, as the assertion
            // checks.
            cloud.SetDownloadStream(received);
            cloud.RemoteFile = "s.txt";
            cloud.Download();
            Assert.Equal("from a stream", Encoding.UTF8.GetString(received.ToArray()));
        }

        [Theory]
        [MemberData(nameof(Providers))]
        public void Deletes_files_and_makes_and_removes_directories(CloudstorageServiceProviders provider)
        {
            Cloudstorage cloud = Folder(provider, "dirs");
            // "sub" is relative, so it is made inside the seeded folder and lists as "sub/".
            cloud.MakeDirectory("sub");
            Assert.Equal(new[] { "a.txt:5", "sub/" }, CloudJobs.List(cloud));
            cloud.RemoveDirectory("sub");
            cloud.DeleteFile("a.txt");
            Assert.Empty(CloudJobs.List(cloud));
            // The top-level folder is removed from the root once it is empty. List adds "/" to
            // directory names, hence the "/" in the checked entry.
            cloud.RemotePath = "/";
            cloud.RemoveDirectory("dirs-" + (int)provider);
            Assert.DoesNotContain("dirs-" + (int)provider + "/", CloudJobs.List(cloud));
        }

        [Theory]
        [InlineData(CloudstorageServiceProviders.GoogleDrive)]
        [InlineData(CloudstorageServiceProviders.OneDrive)]
        [InlineData(CloudstorageServiceProviders.Dropbox)]
        [InlineData(CloudstorageServiceProviders.HDFS)]
        public void Renames_a_file_in_its_folder(CloudstorageServiceProviders provider)
        {
            Cloudstorage cloud = Folder(provider, "rename");
            // Seed left RemoteFile as a.txt, so that file is renamed. The single entry keeps its 5
            // bytes.
            cloud.RenameFile("b.txt");
            Assert.Equal(new[] { "b.txt:5" }, CloudJobs.List(cloud));
        }

        [Fact]
        public void Rename_is_refused_on_BackblazeB2()
        {
            Cloudstorage cloud = Folder(CloudstorageServiceProviders.BackblazeB2, "rename");
            // BackblazeB2 is left out of the rename theory above; here a plain new name still gets
            // 601.
            Assert.Equal(601, Assert.Throws<IPWorksCloudException>(() => cloud.RenameFile("b.txt")).Code);
        }

        [Fact]
        public void A_folder_made_on_BackblazeB2_after_an_upload_is_empty()
        {
            Cloudstorage cloud = Folder(CloudstorageServiceProviders.BackblazeB2, "marker");
            // One marker is made right after the seeded upload. The next one follows an upload
            // onto a.txt that is refused with 608, because Overwrite is off.
            cloud.MakeDirectory("after-file");
            cloud.RemoteFile = "a.txt";
            cloud.SetUploadStream(Files.Stream("a refused stream"));
            Assert.Equal(608, Assert.Throws<IPWorksCloudException>(() => cloud.Upload()).Code);
            cloud.MakeDirectory("after-stream");
            // Both markers list as directories beside a.txt. "marker-12" in the reads below is the
            // folder name Folder built for BackblazeB2.
            Assert.Equal(new[] { "a.txt:5", "after-file/", "after-stream/" }, CloudJobs.List(cloud));
            // The component downloads by a name without its trailing slash, so the markers are read from the stand-in.
            Assert.Empty(servers.B2.Read("marker-12", "after-file/"));
            Assert.Empty(servers.B2.Read("marker-12", "after-stream/"));
        }

        [Theory]
        [MemberData(nameof(Providers))]
        public void Upload_onto_an_existing_file_needs_Overwrite(CloudstorageServiceProviders provider)
        {
            // The folder is seeded by one component, then the Overwrite check runs on a second one
            // that has not been used before.
            Folder(provider, "overwrite");
            // A fresh component, as a later run would have.
            Cloudstorage cloud = servers.Connect(provider);
            cloud.RemotePath = "/overwrite-" + (int)provider;
            cloud.RemoteFile = "a.txt";
            // NeedsOverwrite uploads "changed" (7 bytes) and expects a.txt to show that size
            // afterwards.
            CloudJobs.NeedsOverwrite(cloud);
        }

        [Theory]
        [MemberData(nameof(Providers))]
        public void Downloading_a_missing_file_fails(CloudstorageServiceProviders provider)
        {
            Cloudstorage cloud = Folder(provider, "missing");
            // none.txt is never uploaded. The pattern is case-insensitive, and the single optional
            // character matches "not found", "NotFound" and "not_found".
            cloud.RemoteFile = "none.txt";
            cloud.LocalFile = Files.Temp(null);
            // The message comes from the service's error body.
            Assert.Matches("(?i)not.?found", Assert.Throws<IPWorksCloudException>(() => cloud.Download()).Message);
        }

        [Theory]
        [InlineData(CloudstorageServiceProviders.GoogleDrive)]
        [InlineData(CloudstorageServiceProviders.OneDrive)]
        [InlineData(CloudstorageServiceProviders.Dropbox)]
        [InlineData(CloudstorageServiceProviders.BackblazeB2)]
        public void A_paged_listing_gives_every_page(CloudstorageServiceProviders provider)
        {
            Cloudstorage cloud = Folder(provider, "pages");
            // LocalFile still names Seed's "hello" file, so b.txt and c.txt are 5 bytes too.
            cloud.RemoteFile = "b.txt";
            cloud.Upload();
            cloud.RemoteFile = "c.txt";
            cloud.Upload();
            // With one entry per page, the three files take three pages, and List must return all
            // of them. HDFS is not in this theory.
            cloud.Config("MaxResults=1");
            Assert.Equal(new[] { "a.txt:5", "b.txt:5", "c.txt:5" }, CloudJobs.List(cloud));
        }

        [Fact]
        public void A_Drive_drawing_is_named_with_the_extension_of_its_export_format()
        {
            Cloudstorage cloud = Folder(CloudstorageServiceProviders.GoogleDrive, "drawing");
            // The server's record for a.txt is changed to a Drive drawing type before listing.
            servers.Drive.Find("drawing-3/a.txt").MimeType = "application/vnd.google-apps.drawing";
            cloud.Config("DrawingsExportFormat=svg");
            CloudJobs.List(cloud);
            // NormalizedFileName[0] belongs to the first, and only, listed entry, so the svg
            // export format is appended to its name.
            Assert.Equal("a.txt.svg", cloud.Config("NormalizedFileName[0]"));
        }

        [Fact]
        public void Drive_listings_read_the_copy_flag_as_sent_and_child_pages_keep_the_file_list()
        {
            Cloudstorage cloud = Folder(CloudstorageServiceProviders.GoogleDrive, "children");
            cloud.RemoteFile = "b.txt";
            cloud.Upload();
            // The request class is built with nulls and given the host and Authorization directly,
            // as Connect would for the component.
            DriveResourceClient drive = new DriveResourceClient(null, null);
            drive.Config("HostName=" + servers.Drive.Url);
            drive.SetAuthorization("Bearer stand-in");
            drive.ListNextResources();
            int listed = drive.GetResourceItems().Count();
            // The last listed item, after a.txt and b.txt were uploaded normally, must read false
            // for the copy flag.
            Assert.False(((RemoteItem)drive.GetResourceItems().Get(listed - 1)).GetCopyRequiresWriterPermission());

            drive.Config("MaxResults=1");
            // After the two parent-query calls for the seeded folder with one result a page, the
            // child list must hold 2 entries, a.txt and b.txt. The item list must keep the count
            // read earlier.
            drive.SetParentQuery(servers.Drive.Find("children-3").Id);
            drive.SetParentQuery(servers.Drive.Find("children-3").Id);
            Assert.Equal(2, drive.GetChildCount().Count());
            Assert.Equal(listed, drive.GetResourceItems().Count());
        }

        [Fact]
        public void A_Dropbox_download_keeps_the_extra_header_text()
        {
            Folder(CloudstorageServiceProviders.Dropbox, "headers");
            DropboxRequest dropbox = new DropboxRequest(null, null);
            dropbox.Config("Endpoint=" + servers.Dropbox.Url);
            dropbox.SetAuthorization("Bearer stand-in");
            dropbox.SetOtherHeaders("X-Trace: 1\r\n");
            // "headers-2" is the folder Folder made for Dropbox. The download goes by full path,
            // and the extra header text must read back unchanged afterwards.
            dropbox.DownloadResource("/headers-2/a.txt");
            Assert.Equal("X-Trace: 1\r\n", dropbox.GetOtherHeaders());
        }

        [Fact]
        public void HadoopURL_may_leave_out_the_WebHDFS_path()
        {
            Cloudstorage cloud = servers.Connect(CloudstorageServiceProviders.HDFS);
            // Url replaces the full HadoopUrl that Connect set. The absolute directory must still
            // be created, as the server's record shows.
            cloud.Account.HadoopURL = servers.Hdfs.Url;
            cloud.MakeDirectory("/short-url");
            Assert.NotNull(servers.Hdfs.Find("/short-url"));
        }
    }
}
