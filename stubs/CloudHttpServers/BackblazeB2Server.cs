// Stands in for Backblaze B2's native API v2: b2_authorize_account (Basic key id and key), buckets
// (list, create, delete), b2_get_upload_url and the upload to it (SHA-1 checked), file names and
// versions listings (prefix, delimiter, paging), b2_get_file_info, b2_delete_file_version, and the
// download by name (/file/{bucket}/{name}, GET and HEAD, authorized, Range). Parameters come from the
// query (GET) or the JSON body (POST). Every upload adds a version. Files are kept in memory.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Security.Cryptography;
using System.Text;

namespace CloudHttpServers
{
    /// <summary>
    /// Backblaze B2 stand-in; point the client's authorize URL at <see cref="AuthorizeUrl"/>.
    /// </summary>
    public sealed class BackblazeB2Server : StandInServer
    {
        private const string Api = "/b2api/v2/";
        private const string AccountId = "standinaccount";
        private readonly string keyId;
        private readonly string key;
        /// <summary>
        /// This token never expires in this stub, while B2 authorization tokens are valid for 24
        /// hours only. The upload token is this same value with a fixed prefix.
        /// </summary>
        private readonly string token = Guid.NewGuid().ToString("N");
        private readonly List<Bucket> buckets = new List<Bucket>();
        private readonly List<FileVersion> files = new List<FileVersion>();
        private int nextId;

        /// <summary>
        /// Creates the stand-in with the one application key it accepts.
        /// </summary>
        public BackblazeB2Server(string keyId, string key)
        {
            this.keyId = keyId;
            this.key = key;
        }

        /// <summary>
        /// The URL of b2_authorize_account on this server.
        /// </summary>
        public string AuthorizeUrl
        {
            get { return Url + Api + "b2_authorize_account"; }
        }

        /// <summary>
        /// The content of the newest version of a file, or null.
        /// </summary>
        public byte[] Read(string bucketName, string fileName)
        {
            FileVersion file = files.LastOrDefault(f => f.Bucket.Name == bucketName && f.Name == fileName);
            return file == null || file.Action != "upload" ? null : file.Data;
        }

        /// <inheritdoc />
        protected override void Handle(Exchange x)
        {
            if (x.Path.StartsWith("/file/", StringComparison.Ordinal))
            {
                Download(x);
                return;
            }
            if (!x.Path.StartsWith(Api, StringComparison.Ordinal))
            {
                return;
            }
            string call = x.Path.Substring(Api.Length);
            if (call == "b2_authorize_account")
            {
                Authorize(x);
                return;
            }
            if (call.StartsWith("b2_upload_file/", StringComparison.Ordinal))
            {
                Upload(x, call.Substring("b2_upload_file/".Length));
                return;
            }
            if (x.Header("Authorization") != token)
            {
                Error(x, 401, "bad_auth_token", "Invalid authorization token");
                return;
            }
            Dictionary<string, object> p = x.Method == "POST" ? x.JsonBody() : new Dictionary<string, object>();
            foreach (KeyValuePair<string, string> q in x.Query)
            {
                p[q.Key] = q.Value;
            }
            Bucket bucket = p.ContainsKey("bucketId") ? buckets.FirstOrDefault(b => b.Id == (string)p["bucketId"]) : null;
            if (p.ContainsKey("bucketId") && (string)p["bucketId"] != "" && bucket == null && call != "b2_list_buckets")
            {
                Error(x, 400, "bad_bucket_id", "Invalid bucketId: " + p["bucketId"]);
                return;
            }
            switch (call)
            {
                case "b2_list_buckets":
                    x.Json(200, new Dictionary<string, object>
                    {
                        { "buckets", buckets.Where(b => Text(p, "bucketId") == "" || b.Id == Text(p, "bucketId")).Where(b => Text(p, "bucketName") == "" || b.Name == Text(p, "bucketName")).Select(Json).ToArray() }
                    });
                    return;
                case "b2_create_bucket":
                    if (buckets.Any(b => b.Name == Text(p, "bucketName")))
                    {
                        Error(x, 400, "duplicate_bucket_name", "Bucket name is already in use.");
                        return;
                    }
                    // Any bucketType and any name, even an empty one, are stored as given in this
                    // stub. B2 accepts only its defined bucket types and names that follow its
                    // naming rules.
                    Bucket created = new Bucket { Id = "bkt" + (++nextId).ToString("D6"), Name = Text(p, "bucketName"), Type = Text(p, "bucketType") };
                    buckets.Add(created);
                    x.Json(200, Json(created));
                    return;
                case "b2_delete_bucket":
                    if (files.Any(f => f.Bucket == bucket))
                    {
                        Error(x, 400, "cannot_delete_non_empty_bucket", "Cannot delete non-empty bucket");
                        return;
                    }
                    buckets.Remove(bucket);
                    x.Json(200, Json(bucket));
                    return;
                case "b2_get_upload_url":
                    x.Json(200, new Dictionary<string, object>
                    {
                        { "bucketId", bucket.Id },
                        { "uploadUrl", Url + Api + "b2_upload_file/" + bucket.Id },
                        { "authorizationToken", "upload" + token }
                    });
                    return;
                case "b2_list_file_names":
                case "b2_list_file_versions":
                    List(x, p, bucket, call == "b2_list_file_versions");
                    return;
                case "b2_get_file_info":
                case "b2_delete_file_version":
                    FileVersion file = files.FirstOrDefault(f => f.Id == Text(p, "fileId") && (call == "b2_get_file_info" || f.Name == Text(p, "fileName")));
                    if (file == null)
                    {
                        Error(x, 400, "file_not_present", "File not present: " + Text(p, "fileName") + " " + Text(p, "fileId"));
                        return;
                    }
                    if (call == "b2_delete_file_version")
                    {
                        files.Remove(file);
                        x.Json(200, new Dictionary<string, object> { { "fileId", file.Id }, { "fileName", file.Name } });
                    }
                    else
                    {
                        x.Json(200, Json(file));
                    }
                    return;
            }
            Error(x, 400, "bad_request", "Unsupported call: " + call);
        }

        private void Authorize(Exchange x)
        {
            string header = x.Header("Authorization") ?? "";
            string expected = "Basic " + Convert.ToBase64String(Encoding.UTF8.GetBytes(keyId + ":" + key));
            if (header != expected)
            {
                Error(x, 401, "unauthorized", "Invalid application key id or key");
                return;
            }
            // Every key here gets all capabilities and no bucket or prefix restriction, whereas B2
            // returns the capabilities and limits of the key that was used.
            x.Json(200, new Dictionary<string, object>
            {
                { "accountId", AccountId },
                { "authorizationToken", token },
                { "apiUrl", Url },
                { "downloadUrl", Url },
                { "recommendedPartSize", 100000000 },
                { "absoluteMinimumPartSize", 5000000 },
                {
                    "allowed", new Dictionary<string, object>
                    {
                        { "capabilities", new[] { "listBuckets", "writeBuckets", "deleteBuckets", "listFiles", "readFiles", "writeFiles", "deleteFiles" } },
                        { "bucketId", null },
                        { "bucketName", null },
                        { "namePrefix", null }
                    }
                }
            });
        }

        private void Upload(Exchange x, string bucketId)
        {
            Bucket bucket = buckets.FirstOrDefault(b => b.Id == bucketId);
            if (x.Header("Authorization") != "upload" + token || bucket == null)
            {
                Error(x, 401, "bad_auth_token", "Invalid upload authorization token");
                return;
            }
            string sha1 = Sha1(x.Body);
            string given = x.Header("X-Bz-Content-Sha1") ?? "";
            if (given != "do_not_verify" && !given.StartsWith("unverified:", StringComparison.Ordinal) && !given.Equals(sha1, StringComparison.OrdinalIgnoreCase))
            {
                Error(x, 400, "bad_request", "Sha1 did not match data received");
                return;
            }
            FileVersion file = new FileVersion
            {
                Id = "4_z" + bucket.Id + "_f" + (++nextId).ToString("D6"),
                Bucket = bucket,
                Name = Uri.UnescapeDataString((x.Header("X-Bz-File-Name") ?? "").Replace('+', ' ')),
                ContentType = x.Header("Content-Type") == "b2/x-auto" || x.Header("Content-Type") == null ? "application/octet-stream" : x.Header("Content-Type"),
                Data = x.Body,
                Sha1 = sha1,
                Uploaded = (long)(DateTime.UtcNow - new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)).TotalMilliseconds
            };
            files.Add(file);
            x.Json(200, Json(file));
        }

        private void List(Exchange x, Dictionary<string, object> p, Bucket bucket, bool versions)
        {
            string prefix = Text(p, "prefix");
            string delimiter = Text(p, "delimiter");
            string start = Text(p, "startFileName");
            string startId = Text(p, "startFileId");
            // maxFileCount has no upper bound here. B2 defaults it to 100 as this stub does, but
            // allows at most 10000.
            int max = p.ContainsKey("maxFileCount") ? Convert.ToInt32(p["maxFileCount"]) : 100;
            // Newest version first within a name; names in order.
            IEnumerable<FileVersion> all = files.Where(f => f.Bucket == bucket && f.Name.StartsWith(prefix, StringComparison.Ordinal))
                .OrderBy(f => f.Name, StringComparer.Ordinal).ThenByDescending(f => files.IndexOf(f));
            if (!versions)
            {
                all = all.GroupBy(f => f.Name).Select(g => g.First()).Where(f => f.Action == "upload");
            }
            List<FileVersion> entries = new List<FileVersion>();
            foreach (FileVersion file in all)
            {
                int cut = delimiter.Length == 0 ? -1 : file.Name.IndexOf(delimiter, prefix.Length, StringComparison.Ordinal);
                FileVersion entry = cut < 0 ? file : new FileVersion { Name = file.Name.Substring(0, cut + delimiter.Length), Action = "folder", Bucket = bucket, Data = new byte[0] };
                if (cut >= 0 && entries.Any(e => e.Name == entry.Name))
                {
                    continue;
                }
                entries.Add(entry);
            }
            int from = entries.FindIndex(e => string.CompareOrdinal(e.Name, start) >= 0);
            if (versions && startId.Length > 0 && entries.Any(e => e.Id == startId))
            {
                from = entries.FindIndex(e => e.Id == startId);
            }
            List<FileVersion> rest = entries.Skip(from < 0 ? entries.Count : from).ToList();
            Dictionary<string, object> page = new Dictionary<string, object>
            {
                { "files", rest.Take(max).Select(Json).ToArray() },
                { "nextFileName", rest.Count > max ? rest[max].Name : null }
            };
            if (versions)
            {
                page["nextFileId"] = rest.Count > max ? rest[max].Id : null;
            }
            x.Json(200, page);
        }

        private void Download(Exchange x)
        {
            string rest = x.Path.Substring("/file/".Length);
            int slash = rest.IndexOf('/');
            string bucketName = slash < 0 ? rest : rest.Substring(0, slash);
            string fileName = slash < 0 ? "" : rest.Substring(slash + 1);
            Bucket bucket = buckets.FirstOrDefault(b => b.Name == bucketName);
            if (bucket == null || bucket.Type != "allPublic" && x.Header("Authorization") != token)
            {
                Error(x, 401, "unauthorized", "The bucket is private and the request carries no valid authorization");
                return;
            }
            FileVersion file = files.LastOrDefault(f => f.Bucket == bucket && f.Name == fileName);
            if (file == null || file.Action != "upload")
            {
                Error(x, 404, "not_found", "File with such name does not exist.");
                return;
            }
            x.SetHeader("x-bz-file-name", Uri.EscapeDataString(file.Name));
            x.SetHeader("x-bz-file-id", file.Id);
            x.SetHeader("x-bz-content-sha1", file.Sha1);
            x.Content(file.Data, file.ContentType);
        }

        private Dictionary<string, object> Json(Bucket bucket)
        {
            return new Dictionary<string, object>
            {
                { "accountId", AccountId },
                { "bucketId", bucket.Id },
                { "bucketName", bucket.Name },
                { "bucketType", bucket.Type },
                { "bucketInfo", new Dictionary<string, object>() },
                { "revision", 1 }
            };
        }

        private static Dictionary<string, object> Json(FileVersion file)
        {
            return new Dictionary<string, object>
            {
                { "accountId", AccountId },
                { "action", file.Action },
                { "bucketId", file.Bucket.Id },
                { "contentLength", file.Data.Length },
                { "contentSha1", file.Action == "folder" ? null : file.Sha1 },
                { "contentType", file.Action == "folder" ? null : file.ContentType },
                { "fileId", file.Id },
                { "fileInfo", new Dictionary<string, object>() },
                { "fileName", file.Name },
                { "uploadTimestamp", file.Uploaded }
            };
        }

        private static string Text(Dictionary<string, object> p, string name)
        {
            return p.ContainsKey(name) && p[name] != null ? Convert.ToString(p[name]) : "";
        }

        private static string Sha1(byte[] data)
        {
            using (SHA1 sha1 = SHA1.Create())
            {
                return BitConverter.ToString(sha1.ComputeHash(data)).Replace("-", "").ToLowerInvariant();
            }
        }

        private static void Error(Exchange x, int status, string code, string message)
        {
            x.Json(status, new Dictionary<string, object> { { "status", status }, { "code", code }, { "message", message } });
        }

        private sealed class Bucket
        {
            public string Id;
            public string Name;
            public string Type;
        }

        private sealed class FileVersion
        {
            public string Id;
            public Bucket Bucket;
            public string Name;
            public string Action = "upload";
            public string ContentType;
            public byte[] Data;
            public string Sha1;
            public long Uploaded;
        }
    }
}
