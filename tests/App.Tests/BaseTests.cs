using System.IO;
using System.Text;
using App.Uploads;
using Xunit;

namespace AppTests
{
    public class BaseTests
    {
        [Fact]
        public void RemotePathSplitsIntoBucketAndKey()
        {
            TextBuilder bucket = new TextBuilder();
            TextBuilder key = new TextBuilder();
            PathParser.SplitPath("/photos/2024/cat.jpg", bucket, key, true);
            Assert.Equal("photos", bucket.GetString());
            Assert.Equal("2024/cat.jpg", key.GetString());

            TextBuilder parent = new TextBuilder();
            TextBuilder name = new TextBuilder();
            PathParser.SplitPath("/photos/2024/cat.jpg", parent, name, false);
            Assert.Equal("/photos/2024", parent.GetString());
            Assert.Equal("cat.jpg", name.GetString());
        }

        [Fact]
        public void ClonedObjectLocationChangesApartFromTheOriginal()
        {
            ObjectLocation original = new ObjectLocation("key", "upload", "version", "bucket");
            ObjectLocation copy = (ObjectLocation)original.Clone();
            copy.SetObjectKey("other");
            copy.ResetAll();
            Assert.Equal("key", original.GetObjectKey());
            Assert.Equal("bucket", original.GetBucketName());
        }

        [Fact]
        public void PresignedS3UrlMatchesTheAwsExample()
        {
            // AWS S3 documentation, "Authenticating Requests: Using Query Parameters" example.
            SignatureBuilder signer = new SignatureBuilder(null);
            signer.ResetState();
            signer.SetCredentials("AKIAIOSFODNN7EXAMPLE", "wJalrXUtnFEMI/K7MDENG/bPxRfiCYEXAMPLEKEY", "s3");
            signer.SetExpires(86400);
            signer.SetFixedTime(1369353600);
            TextBuilder signature = new TextBuilder();
            signer.Sign(true, "GET", "us-east-1", "https://examplebucket.s3.amazonaws.com/test.txt", new EntryList(), new EntryList(), "UNSIGNED-PAYLOAD", signature);
            Assert.Equal("aeeed9bbccd4d02ee5c0109b86d86835f995330da4c265957d157751f604d404", signature.GetString());
        }

        [Fact]
        public void XmlAndJsonResponsesAreReadByPath()
        {
            PartUploadHandler s3 = new PartUploadHandler(null, null);
            TextBuilder xml = new TextBuilder();
            xml.Assign("<?xml version=\"1.0\"?><ListBucketResult xmlns=\"http://s3.amazonaws.com/doc/2006-03-01/\"><Name>b</Name>"
                + "<Contents><Key>a.txt</Key><Size>3</Size></Contents><Contents><Key>b.txt</Key><Size>12</Size></Contents></ListBucketResult>");
            s3.WriteResponseLog(xml);
            TextBuilder value = new TextBuilder();
            Assert.True(s3.TryReadValue("/ListBucketResult/[3]/Key", value));
            Assert.Equal("b.txt", value.GetString());
            s3.SetIndexedPath("/ListBucketResult", 3, "/Size");
            Assert.Equal(12L, s3.GetLongSize());
            Assert.False(s3.TryReadValue("/ListBucketResult/Missing", value));

            // The JSON clients hide some of these names with their own members, so read through the base.
            JsonXPathAdapter b2 = new B2Client(null, null);
            TextBuilder json = new TextBuilder();
            json.Assign("{\"buckets\":[{\"bucketName\":\"one\"},{\"bucketName\":\"two\",\"revision\":7,\"info\":null}]}");
            b2.WriteContent(json);
            Assert.Equal(2, CountChildren(b2, "/json/buckets"));
            Assert.True(b2.IsDefinedPair("/json/buckets/[2]", "/bucketName"));
            Assert.Equal("two", b2.GetText());
            b2.WriteIndexedPath("/json/buckets", 2, "/revision");
            Assert.Equal(7L, b2.GetLongValue());
            Assert.False(b2.TryGetValueAt("/json/buckets/[2]/info", true, value));
        }

        private static int CountChildren(JsonXPathAdapter client, string path)
        {
            client.SetPath(path);
            return client.GetChildCount();
        }

        [Theory]
        [InlineData(0)]
        [InlineData(1)]
        [InlineData(7)]
        [InlineData(11)]
        public void EncryptedUploadDecryptsOnDownload(int algorithm)
        {
            string file = Path.GetTempFileName();
            try
            {
                PartUploadHandler client = new PartUploadHandler(null, null);
                client.SetEncryptionAlgorithm(algorithm);
                client.SetEncryptionPassword("pass phrase");
                ByteBuffer plain = new ByteBuffer();
                plain.Set(Encoding.UTF8.GetBytes("seventeen bytes!! and more"));
                File.Delete(file);
                client.ProcessEncryption(file, true, plain, null);
                Assert.NotEqual(plain.ToArray(), File.ReadAllBytes(file));

                MemoryStream target = new MemoryStream();
                TransferStream decrypting = new DecryptionStream(new TransferStream(target), client.CreateDecryptor());
                byte[] cipher = File.ReadAllBytes(file);
                decrypting.Write(cipher, 0, cipher.Length);
                decrypting.Finish();
                Assert.Equal("seventeen bytes!! and more", Encoding.UTF8.GetString(target.ToArray()));
            }
            finally
            {
                File.Delete(file);
            }
        }
    }
}
