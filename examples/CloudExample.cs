/*
 * Runs an upload, listing and download round trip through the IPWorks Cloud component against a
 * local S3-compatible server from CloudServer, using a temporary folder unique to the run. The
 * server exists only inside the using block, so every cloud call happens there. The folder is
 * deleted once the server is disposed, and the method returns 0.
 */
using System;
using System.IO;
using CloudServers;
using nsoftware.IPWorksCloud;

namespace Examples
{
    /// <summary>
    /// The cloud component against s3rver standing in for Amazon S3: uploads a file, lists the
    /// bucket, downloads the file back and prints what came back.
    /// </summary>
    public static class CloudExample
    {
        /// <summary>
        /// Runs the example; returns the exit code.
        /// </summary>
        public static int Run()
        {
            string folder = Path.Combine(Path.GetTempPath(), "cloud-example-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            using (CloudServer server = CloudServer.StartS3())
            {
                Console.WriteLine("s3rver listens on 127.0.0.1:" + server.Port);
                Cloudstorage cloud = new Cloudstorage { ServiceProvider = CloudstorageServiceProviders.AmazonS3 };
                // Both keys get the same CloudServer.S3Key value, and the URL setting sends
                // requests to the local server's port.
                cloud.Account.AccessKey = CloudServer.S3Key;
                cloud.Account.SecretKey = CloudServer.S3Key;
                cloud.Config("URL=http://127.0.0.1:" + server.Port);
                // Path-style addressing keeps the bucket in the request path, so the host stays
                // 127.0.0.1.
                cloud.Config("UseVirtualHosting=false");
                // Prints each entry that ListDirectory reports through this event.
                cloud.OnDirList += (sender, e) => Console.WriteLine("  " + e.FileName + "  " + e.FileSize + " bytes  " + e.FileTime);

                string upload = Path.Combine(folder, "hello.txt");
                // The UTC timestamp makes the file's content differ on each run.
                File.WriteAllText(upload, "Hello from the cloud example, " + DateTime.UtcNow.ToString("u") + "\n");
                // RemotePath and RemoteFile together give /example/hello.txt for the upload.
                cloud.MakeDirectory("/example");
                cloud.RemotePath = "/example";
                cloud.LocalFile = upload;
                cloud.RemoteFile = "hello.txt";
                cloud.Upload();
                Console.WriteLine("uploaded " + upload + " to /example/hello.txt");

                Console.WriteLine("listing of /example:");
                // Upload, listing and download all read RemoteFile, so it is emptied here and set
                // again before the download.
                cloud.RemoteFile = "";
                cloud.ListDirectory();

                string download = Path.Combine(folder, "back.txt");
                cloud.RemoteFile = "hello.txt";
                cloud.LocalFile = download;
                cloud.Download();
                Console.WriteLine("downloaded /example/hello.txt to " + download + ":");
                Console.Write(File.ReadAllText(download));
            }
            Directory.Delete(folder, true);
            return 0;
        }
    }
}
