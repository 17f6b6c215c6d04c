// Stands in for a Hadoop HDFS name node and data node over the WebHDFS REST API (/webhdfs/v1):
// LISTSTATUS, GETFILESTATUS, MKDIRS, DELETE, RENAME, CREATE and APPEND (two steps, with or without
// noredirect), OPEN and GETHOMEDIRECTORY, with RemoteException errors. Files are kept in memory.
using System;
using System.Collections.Generic;
using System.Linq;

namespace CloudHttpServers
{
    /// <summary>
    /// WebHDFS stand-in; point HadoopURL at <see cref="HadoopUrl"/>.
    /// </summary>
    public sealed class WebHdfsServer : StandInServer
    {
        /// <summary>
        /// Answers each request under the /webhdfs/v1 prefix by turning the rest of the URL into a
        /// path, looking it up in one case-sensitive in-memory tree and acting on the op parameter;
        /// a request outside the prefix is left unanswered, so Exchange.Close sends its 404. Errors
        /// go out as a RemoteException JSON body built by Error, and GETFILESTATUS, LISTSTATUS,
        /// OPEN and APPEND first report an absent item through Missing. CREATE and APPEND take two
        /// requests: the first, without data=true, only hands back a Location pointing at this same
        /// server, and the second carries the bytes. LastUser keeps the latest user.name across
        /// requests and feeds GETHOMEDIRECTORY.
        /// </summary>
        private const string Prefix = "/webhdfs/v1";
        private readonly ItemTree tree = new ItemTree(false, "root");

        /// <summary>
        /// The WebHDFS base URL, e.g. http://127.0.0.1:40123/webhdfs/v1.
        /// </summary>
        public string HadoopUrl
        {
            get { return Url + Prefix; }
        }

        /// <summary>
        /// The user name of the last request that named one (user.name), or null.
        /// </summary>
        public string LastUser { get; private set; }

        /// <summary>
        /// The item at a path, or null.
        /// </summary>
        public Item Find(string path)
        {
            return tree.Find(path);
        }

        /// <inheritdoc />
        protected override void Handle(Exchange x)
        {
            if (!x.Path.StartsWith(Prefix, StringComparison.Ordinal))
            {
                return;
            }
            string path = "/" + x.Path.Substring(Prefix.Length).Trim('/');
            LastUser = x.Param("user.name", LastUser);
            Item item = tree.Find(path);
            switch ((x.Param("op") ?? "").ToUpperInvariant())
            {
                case "GETFILESTATUS":
                    if (Missing(x, item, path))
                    {
                        return;
                    }
                    x.Json(200, new Dictionary<string, object> { { "FileStatus", Status(item, item.Name) } });
                    return;
                case "LISTSTATUS":
                    if (Missing(x, item, path))
                    {
                        return;
                    }
                    IEnumerable<Item> entries = item.IsFolder ? item.Children.OrderBy(c => c.Name, StringComparer.Ordinal) : new[] { item };
                    x.Json(200, new Dictionary<string, object>
                    {
                        { "FileStatuses", new Dictionary<string, object> { { "FileStatus", entries.Select(c => Status(c, c == item ? "" : c.Name)).ToArray() } } }
                    });
                    return;
                case "MKDIRS":
                    x.Json(200, new Dictionary<string, object> { { "boolean", tree.MakeFolders(path) != null } });
                    return;
                case "DELETE":
                    if (item == null || item == tree.Root)
                    {
                        x.Json(200, new Dictionary<string, object> { { "boolean", false } });
                        return;
                    }
                    if (item.IsFolder && item.Children.Count > 0 && x.Param("recursive") != "true")
                    {
                        Error(x, 403, "PathIsNotEmptyDirectoryException", "`" + path + " is non empty': Directory is not empty");
                        return;
                    }
                    tree.Remove(item);
                    x.Json(200, new Dictionary<string, object> { { "boolean", true } });
                    return;
                case "RENAME":
                    x.Json(200, new Dictionary<string, object> { { "boolean", Rename(item, x.Param("destination") ?? "") } });
                    return;
                case "CREATE":
                case "APPEND":
                    Write(x, item, path);
                    return;
                case "OPEN":
                    if (Missing(x, item, path))
                    {
                        return;
                    }
                    if (item.IsFolder)
                    {
                        Error(x, 404, "FileNotFoundException", "Path is not a file: " + path);
                        return;
                    }
                    long offset = long.Parse(x.Param("offset", "0"));
                    long length = long.Parse(x.Param("length", "-1"));
                    byte[] data = item.Data.Skip((int)Math.Min(offset, item.Data.Length)).ToArray();
                    x.Bytes(200, length < 0 ? data : data.Take((int)length).ToArray(), "application/octet-stream");
                    return;
                case "GETHOMEDIRECTORY":
                    x.Json(200, new Dictionary<string, object> { { "Path", "/user/" + (LastUser ?? "dr.who") } });
                    return;
                default:
                    Error(x, 400, "IllegalArgumentException", "Invalid value for webhdfs parameter \"op\": " + x.Param("op"));
                    return;
            }
        }

        private bool Rename(Item item, string destination)
        {
            string parentPath, name;
            ItemTree.Split(destination, out parentPath, out name);
            Item parent = tree.Find(parentPath);
            if (item == null || item == tree.Root || parent == null || !parent.IsFolder || name.Length == 0 || tree.Child(parent, name) != null)
            {
                return false;
            }
            tree.Move(item, parent, name);
            return true;
        }

        private void Write(Exchange x, Item item, string path)
        {
            bool create = x.Param("op").Equals("CREATE", StringComparison.OrdinalIgnoreCase);
            if (x.Param("data") != "true")
            {
                // The name node step: send the client to the data node (this same server).
                string location = HadoopUrl + path + "?op=" + (create ? "CREATE" : "APPEND") + "&data=true&overwrite=" + x.Param("overwrite", "false");
                if (x.Param("noredirect") == "true")
                {
                    x.Json(200, new Dictionary<string, object> { { "Location", location } });
                }
                else
                {
                    x.SetHeader("Location", location);
                    x.Status(307);
                }
                return;
            }
            if (!create)
            {
                if (Missing(x, item, path))
                {
                    return;
                }
                item.Write(item.Data.Concat(x.Body).ToArray());
                x.Status(200);
                return;
            }
            if (item != null && (item.IsFolder || x.Param("overwrite") != "true"))
            {
                Error(x, 403, "FileAlreadyExistsException", path + " for client 127.0.0.1 already exists");
                return;
            }
            string parentPath, name;
            ItemTree.Split(path, out parentPath, out name);
            Item parent = tree.MakeFolders(parentPath);
            if (parent == null)
            {
                Error(x, 403, "ParentNotDirectoryException", "Parent path is not a directory: " + parentPath);
                return;
            }
            if (item != null)
            {
                item.Write(x.Body);
            }
            else
            {
                tree.Add(parent, name, false, x.Body);
            }
            x.SetHeader("Location", "hdfs://127.0.0.1" + path);
            x.Status(201);
        }

        private static Dictionary<string, object> Status(Item item, string suffix)
        {
            long millis = (long)(item.Modified - new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)).TotalMilliseconds;
            return new Dictionary<string, object>
            {
                { "accessTime", item.IsFolder ? 0 : millis },
                { "blockSize", item.IsFolder ? 0 : 134217728 },
                { "childrenNum", item.Children.Count },
                { "group", "supergroup" },
                { "length", item.IsFolder ? 0 : item.Data.Length },
                { "modificationTime", millis },
                { "owner", "hdfs" },
                { "pathSuffix", suffix },
                { "permission", item.IsFolder ? "755" : "644" },
                { "replication", item.IsFolder ? 0 : 1 },
                { "type", item.IsFolder ? "DIRECTORY" : "FILE" }
            };
        }

        private static bool Missing(Exchange x, Item item, string path)
        {
            if (item != null)
            {
                return false;
            }
            Error(x, 404, "FileNotFoundException", "File does not exist: " + path);
            return true;
        }

        private static void Error(Exchange x, int status, string exception, string message)
        {
            x.Json(status, new Dictionary<string, object>
            {
                { "RemoteException", new Dictionary<string, object> { { "exception", exception }, { "javaClassName", "java.io." + exception }, { "message", message } } }
            });
        }
    }
}
