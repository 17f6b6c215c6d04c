// Stands in for the Google Drive API v3 (www.googleapis.com): files list with q, pageSize and
// pageToken, file metadata and alt=media download, create (folders and empty files), update (PATCH),
// delete, and resumable uploads (/upload/drive/v3/files?uploadType=resumable, then PUT to the session
// URL). Files are kept in memory; every item has a generated id.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Text.RegularExpressions;

namespace CloudHttpServers
{
    /// <summary>
    /// Google Drive stand-in; point the client's HostName at <see cref="StandInServer.Url"/>.
    /// </summary>
    public sealed class GoogleDriveServer : StandInServer
    {
        /// <summary>
        /// The media type Drive gives folders.
        /// </summary>
        public const string FolderType = "application/vnd.google-apps.folder";

        private readonly ItemTree tree = new ItemTree(false, "0AStandInRoot");
        private readonly Dictionary<string, Session> sessions = new Dictionary<string, Session>();
        private int nextSession;

        /// <summary>
        /// The item at a path of names, or null.
        /// </summary>
        public Item Find(string path)
        {
            return tree.Find(path);
        }

        /// <inheritdoc />
        protected override void Handle(Exchange x)
        {
            const string Files = "/drive/v3/files";
            const string Uploads = "/upload/drive/v3/files";
            if (x.Path.TrimEnd('/') == Files)
            {
                if (x.Method == "GET")
                {
                    List(x);
                }
                else if (x.Method == "POST")
                {
                    Dictionary<string, object> metadata = x.JsonBody();
                    Item created = Create(x, metadata, new byte[0]);
                    if (created != null)
                    {
                        x.Json(200, Resource(created));
                    }
                }
                return;
            }
            if (x.Path.StartsWith(Files + "/", StringComparison.Ordinal))
            {
                string id = x.Path.Substring(Files.Length + 1);
                Item item = id == "root" ? tree.Root : tree.FindId(id);
                if (item == null)
                {
                    Error(x, 404, "notFound", "File not found: " + id + ".");
                }
                else if (x.Method == "GET" && x.Param("alt") == "media")
                {
                    x.Content(item.Data, item.MimeType);
                }
                else if (x.Method == "GET")
                {
                    x.Json(200, Resource(item));
                }
                else if (x.Method == "DELETE")
                {
                    tree.Remove(item);
                    x.Status(204);
                }
                else if (x.Method == "PATCH" && Update(x, item, x.JsonBody()))
                {
                    x.Json(200, Resource(item));
                }
                return;
            }
            if (x.Path.StartsWith(Uploads, StringComparison.Ordinal))
            {
                Upload(x, x.Path.Substring(Uploads.Length).TrimStart('/'));
            }
        }

        private void List(Exchange x)
        {
            string q = x.Param("q", "");
            // Only "'id' in parents", "mimeType =" or "!=", "trashed =" and "name =" are read from
            // q, and every clause found must hold whatever joins them; real Drive parses the full
            // query language, including or, not, contains and parentheses.
            List<string> parents = Regex.Matches(q, @"'([^']*)'\s+in\s+parents").Cast<Match>().Select(m => m.Groups[1].Value).ToList();
            Match type = Regex.Match(q, @"mimeType\s*(!?=)\s*'([^']*)'");
            Match trashed = Regex.Match(q, @"trashed\s*=\s*(true|false)");
            Match name = Regex.Match(q, @"name\s*=\s*'([^']*)'");
            List<Item> found = tree.All(tree.Root).Where(i => i != tree.Root
                && (parents.Count == 0 || parents.Contains(i.Parent.Id) || (parents.Contains("root") && i.Parent == tree.Root))
                && (!type.Success || (i.MimeType == type.Groups[2].Value) == (type.Groups[1].Value == "="))
                && (!trashed.Success || i.Trashed == (trashed.Groups[1].Value == "true"))
                && (!name.Success || i.Name == name.Groups[1].Value)).ToList();
            int size = Math.Min(int.Parse(x.Param("pageSize", "100")), 1000);
            int start = int.Parse(x.Param("pageToken", "0"));
            Dictionary<string, object> page = new Dictionary<string, object>
            {
                { "kind", "drive#fileList" },
                { "incompleteSearch", false },
                { "files", found.Skip(start).Take(size).Select(Resource).ToArray() }
            };
            if (start + size < found.Count)
            {
                // The page token is the decimal offset of the next item, where real Drive hands
                // out an opaque token.
                page["nextPageToken"] = (start + size).ToString();
            }
            x.Json(200, page);
        }

        private Item Create(Exchange x, Dictionary<string, object> metadata, byte[] data)
        {
            object[] parentIds = metadata.ContainsKey("parents") ? ((System.Collections.IEnumerable)metadata["parents"]).Cast<object>().ToArray() : new object[0];
            string parentId = parentIds.Length > 0 ? (string)parentIds[0] : "root";
            Item parent = parentId == "root" ? tree.Root : tree.FindId(parentId);
            if (parent == null || !parent.IsFolder)
            {
                Error(x, 404, "notFound", "File not found: " + parentId + ".");
                return null;
            }
            string mimeType = metadata.ContainsKey("mimeType") ? (string)metadata["mimeType"] : "application/octet-stream";
            Item item = tree.Add(parent, metadata.ContainsKey("name") ? (string)metadata["name"] : "Untitled", mimeType == FolderType, data);
            item.MimeType = mimeType;
            return item;
        }

        private bool Update(Exchange x, Item item, Dictionary<string, object> metadata)
        {
            if (metadata.ContainsKey("name"))
            {
                item.Name = (string)metadata["name"];
            }
            if (metadata.ContainsKey("trashed"))
            {
                item.Trashed = (bool)metadata["trashed"];
            }
            // The removeParents parameter is ignored here, and each addParents id moves the item
            // rather than adding a parent, so the item ends up under the last id listed; real
            // Drive takes parents through both parameters.
            foreach (string id in x.Param("addParents", "").Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
            {
                Item parent = id == "root" ? tree.Root : tree.FindId(id);
                if (parent == null)
                {
                    Error(x, 404, "notFound", "File not found: " + id + ".");
                    return false;
                }
                tree.Move(item, parent, item.Name);
            }
            item.Modified = DateTime.UtcNow;
            return true;
        }

        private void Upload(Exchange x, string id)
        {
            string uploadId = x.Param("upload_id");
            // Any request without upload_id opens a resumable session whatever uploadType says, so
            // simple (media) and multipart uploads, which real Drive accepts in one request, are
            // not handled.
            if (uploadId == null)
            {
                // Opening a resumable session: the metadata now, the content in later PUTs.
                Item target = id.Length > 0 ? tree.FindId(id) : null;
                if (id.Length > 0 && target == null)
                {
                    Error(x, 404, "notFound", "File not found: " + id + ".");
                    return;
                }
                uploadId = "s" + (++nextSession);
                sessions[uploadId] = new Session { Metadata = x.JsonBody(), Target = target };
                // Sessions here are kept until their upload completes and never expire, unlike
                // real Drive resumable session URLs.
                x.SetHeader("Location", Url + "/upload/drive/v3/files?uploadType=resumable&upload_id=" + uploadId);
                x.Status(200);
                return;
            }
            Session session;
            if (!sessions.TryGetValue(uploadId, out session))
            {
                Error(x, 404, "notFound", "Upload session not found.");
                return;
            }
            Match range = Regex.Match(x.Header("Content-Range") ?? "", @"bytes (\d+)-(\d+)/(\d+)|bytes \*/(\d+)");
            long total = range.Success ? long.Parse(range.Groups[3].Success && range.Groups[3].Length > 0 ? range.Groups[3].Value : range.Groups[4].Value) : x.Body.Length;
            if (range.Success && range.Groups[1].Length > 0 && long.Parse(range.Groups[1].Value) == session.Data.Length)
            {
                session.Data.Write(x.Body, 0, x.Body.Length);
            }
            else if (!range.Success)
            {
                session.Data.Write(x.Body, 0, x.Body.Length);
            }
            if (session.Data.Length < total)
            {
                if (session.Data.Length > 0)
                {
                    x.SetHeader("Range", "bytes=0-" + (session.Data.Length - 1));
                }
                x.Status(308);
                return;
            }
            sessions.Remove(uploadId);
            Item item = session.Target;
            if (item == null)
            {
                item = Create(x, session.Metadata, session.Data.ToArray());
                if (item == null)
                {
                    return;
                }
            }
            else
            {
                item.Write(session.Data.ToArray());
                Update(x, item, session.Metadata);
            }
            x.Json(200, Resource(item));
        }

        private Dictionary<string, object> Resource(Item item)
        {
            // The fields parameter is ignored and the full resource is always returned, with a
            // fixed owner; real Drive v3 returns only kind, id, name and mimeType unless fields
            // asks for more.
            Dictionary<string, object> resource = new Dictionary<string, object>
            {
                { "kind", "drive#file" },
                { "id", item.Id },
                { "name", item == tree.Root ? "My Drive" : item.Name },
                { "mimeType", item.IsFolder ? FolderType : item.MimeType },
                { "createdTime", Rfc3339(item.Created) },
                { "modifiedTime", Rfc3339(item.Modified) },
                { "trashed", item.Trashed },
                { "starred", false },
                { "owners", new[] { new Dictionary<string, object> { { "displayName", "Stand-in User" }, { "emailAddress", "user@example.invalid" } } } }
            };
            if (item.Parent != null)
            {
                resource["parents"] = new[] { item.Parent.Id };
            }
            if (!item.IsFolder)
            {
                resource["size"] = item.Data.Length.ToString();
                // No copy restriction is modelled, so none is ever set.
                resource["copyRequiresWriterPermission"] = false;
                resource["originalFilename"] = item.Name;
                using (MD5 md5 = MD5.Create())
                {
                    resource["md5Checksum"] = BitConverter.ToString(md5.ComputeHash(item.Data)).Replace("-", "").ToLowerInvariant();
                }
            }
            return resource;
        }

        private static void Error(Exchange x, int code, string reason, string message)
        {
            x.Json(code, new Dictionary<string, object>
            {
                {
                    "error", new Dictionary<string, object>
                    {
                        { "errors", new[] { new Dictionary<string, object> { { "domain", "global" }, { "reason", reason }, { "message", message } } } },
                        { "code", code },
                        { "message", message }
                    }
                }
            });
        }

        private sealed class Session
        {
            public Dictionary<string, object> Metadata;
            public Item Target;
            public MemoryStream Data = new MemoryStream();
        }
    }
}
