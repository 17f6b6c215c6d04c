// Stands in for the Dropbox API v2 on its three hosts (api., content. and notify.dropboxapi.com,
// all served here on one port): files/get_metadata, list_folder (+ /continue, /get_latest_cursor),
// create_folder_v2, delete_v2, move_v2, download, upload and the upload_session start / append_v2 /
// finish calls, with the "arg" JSON in the query or the Dropbox-API-Arg header and Dropbox's error
// JSON (409 with error_summary). Paths compare without case. Files are kept in memory.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;

namespace CloudHttpServers
{
    /// <summary>
    /// Dropbox stand-in; point the client's Dropbox hosts at <see cref="StandInServer.Url"/>.
    /// </summary>
    public sealed class DropboxServer : StandInServer
    {
        private readonly ItemTree tree = new ItemTree(true, "standinroot");
        private readonly Dictionary<string, MemoryStream> sessions = new Dictionary<string, MemoryStream>();
        private int nextSession;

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
            string argText = x.Param("arg") ?? x.Header("Dropbox-API-Arg");
            bool content = argText != null || x.Path.StartsWith("/2/files/upload", StringComparison.Ordinal);
            Dictionary<string, object> arg = content ? Exchange.ParseJson(argText) : x.JsonBody();
            Item item;
            switch (x.Path)
            {
                case "/2/files/get_metadata":
                    if (Lookup(x, arg, "path", "path", out item))
                    {
                        x.Json(200, Metadata(item));
                    }
                    return;
                case "/2/files/list_folder":
                case "/2/files/list_folder/get_latest_cursor":
                    if (Lookup(x, arg, "path", "path", out item))
                    {
                        string cursor = Cursor(item.Path, Flag(arg, "recursive"), x.Path.EndsWith("cursor") ? -1 : 0, arg.ContainsKey("limit") ? Convert.ToInt32(arg["limit"]) : 2000);
                        if (x.Path.EndsWith("cursor"))
                        {
                            x.Json(200, new Dictionary<string, object> { { "cursor", cursor } });
                        }
                        else
                        {
                            List(x, cursor);
                        }
                    }
                    return;
                case "/2/files/list_folder/continue":
                    List(x, (string)arg["cursor"]);
                    return;
                case "/2/files/create_folder_v2":
                    Create(x, arg);
                    return;
                case "/2/files/delete_v2":
                // permanently_delete answers with the item's metadata here, while Dropbox returns
                // no result for that call.
                case "/2/files/permanently_delete":
                    if (Lookup(x, arg, "path", "path_lookup", out item))
                    {
                        tree.Remove(item);
                        x.Json(200, new Dictionary<string, object> { { "metadata", Metadata(item) } });
                    }
                    return;
                case "/2/files/move_v2":
                    Move(x, arg);
                    return;
                case "/2/files/download":
                    if (Lookup(x, arg, "path", "path", out item))
                    {
                        if (item.IsFolder)
                        {
                            Error(x, "path/not_file/", "path", "not_file");
                            return;
                        }
                        x.SetHeader("Dropbox-API-Result", Exchange.ToJson(Metadata(item)));
                        x.Content(item.Data, "application/octet-stream");
                    }
                    return;
                case "/2/files/upload":
                    Upload(x, arg, x.Body);
                    return;
                case "/2/files/upload_session/start":
                    string id = "session" + (++nextSession);
                    sessions[id] = new MemoryStream();
                    sessions[id].Write(x.Body, 0, x.Body.Length);
                    x.Json(200, new Dictionary<string, object> { { "session_id", id } });
                    return;
                case "/2/files/upload_session/append_v2":
                case "/2/files/upload_session/finish":
                    Dictionary<string, object> cursorArg = (Dictionary<string, object>)arg["cursor"];
                    MemoryStream data;
                    if (!sessions.TryGetValue((string)cursorArg["session_id"], out data))
                    {
                        Error(x, "lookup_failed/not_found/", "lookup_failed", "not_found");
                        return;
                    }
                    // For finish, this stub expects the offset to include the bytes sent with the
                    // finish call itself. Dropbox expects the offset at which that call's data is
                    // appended, which is the length already uploaded.
                    if (Convert.ToInt64(cursorArg["offset"]) != data.Length + (x.Path.EndsWith("finish") ? x.Body.Length : 0))
                    {
                        Error(x, "lookup_failed/incorrect_offset/", "lookup_failed", "incorrect_offset");
                        return;
                    }
                    data.Write(x.Body, 0, x.Body.Length);
                    if (x.Path.EndsWith("finish"))
                    {
                        sessions.Remove((string)cursorArg["session_id"]);
                        Upload(x, (Dictionary<string, object>)arg["commit"], data.ToArray());
                    }
                    else
                    {
                        x.Json(200, null);
                    }
                    return;
            }
        }

        private void List(Exchange x, string cursor)
        {
            string[] parts = Encoding.UTF8.GetString(Convert.FromBase64String(cursor)).Split('\n');
            Item folder = tree.Find(parts[0]);
            bool recursive = parts[1] == "True";
            int offset = int.Parse(parts[2]);
            int limit = int.Parse(parts[3]);
            if (folder == null)
            {
                Error(x, "path/not_found/", "path", "not_found");
                return;
            }
            // list_folder/continue only pages on through the current listing from the offset in
            // the cursor, so it never returns deleted entries. Dropbox's continue returns the
            // changes since the cursor, with deletions included as entries tagged deleted.
            List<Item> all = (recursive ? tree.All(folder).Skip(folder == tree.Root ? 1 : 0) : folder.Children).ToList();
            if (offset < 0)
            {
                offset = all.Count;
            }
            List<Item> page = all.Skip(offset).Take(limit).ToList();
            bool more = offset + page.Count < all.Count;
            x.Json(200, new Dictionary<string, object>
            {
                { "entries", page.Select(Metadata).ToArray() },
                { "cursor", Cursor(parts[0], recursive, offset + page.Count, limit) },
                { "has_more", more }
            });
        }

        private void Create(Exchange x, Dictionary<string, object> arg)
        {
            string path = (string)arg["path"], parentPath, name;
            ItemTree.Split(path, out parentPath, out name);
            Item parent = tree.MakeFolders(parentPath);
            if (parent == null)
            {
                Error(x, "path/conflict/file/", "path", "conflict");
                return;
            }
            if (tree.Child(parent, name) != null)
            {
                if (!Flag(arg, "autorename"))
                {
                    Error(x, "path/conflict/folder/", "path", "conflict");
                    return;
                }
                name = tree.FreeName(parent, name);
            }
            x.Json(200, new Dictionary<string, object> { { "metadata", Metadata(tree.Add(parent, name, true, null)) } });
        }

        private void Move(Exchange x, Dictionary<string, object> arg)
        {
            Item item;
            if (!Lookup(x, arg, "from_path", "from_lookup", out item))
            {
                return;
            }
            string parentPath, name;
            ItemTree.Split((string)arg["to_path"], out parentPath, out name);
            Item parent = tree.MakeFolders(parentPath);
            Item existing = parent == null ? null : tree.Child(parent, name);
            if (parent == null || existing != null && existing != item && !Flag(arg, "autorename"))
            {
                Error(x, "to/conflict/", "to", "conflict");
                return;
            }
            if (existing != null && existing != item)
            {
                name = tree.FreeName(parent, name);
            }
            tree.Move(item, parent, name);
            x.Json(200, new Dictionary<string, object> { { "metadata", Metadata(item) } });
        }

        private void Upload(Exchange x, Dictionary<string, object> arg, byte[] data)
        {
            string path = (string)arg["path"], parentPath, name;
            ItemTree.Split(path, out parentPath, out name);
            Item parent = tree.MakeFolders(parentPath);
            Item existing = parent == null ? null : tree.Child(parent, name);
            // A rev given with update mode is never compared here; Dropbox reports a conflict when
            // it is not the file's current rev.
            string mode = arg.ContainsKey("mode") ? (arg["mode"] as string ?? "update") : "add";
            if (parent == null || existing != null && (existing.IsFolder || mode == "add" && !existing.Data.SequenceEqual(data)))
            {
                if (parent == null || !Flag(arg, "autorename"))
                {
                    Error(x, "path/conflict/file/", "path", "conflict");
                    return;
                }
                name = tree.FreeName(parent, name);
                existing = null;
            }
            if (existing == null)
            {
                existing = tree.Add(parent, name, false, data);
            }
            else
            {
                existing.Write(data);
            }
            x.Json(200, Metadata(existing));
        }

        private bool Lookup(Exchange x, Dictionary<string, object> arg, string field, string errorTag, out Item item)
        {
            string path = arg.ContainsKey(field) ? (string)arg[field] : "";
            item = path.StartsWith("id:", StringComparison.Ordinal) ? tree.FindId(path.Substring(3)) : tree.Find(path);
            if (item != null)
            {
                return true;
            }
            Error(x, errorTag + "/not_found/", errorTag, "not_found");
            return false;
        }

        private Dictionary<string, object> Metadata(Item item)
        {
            Dictionary<string, object> metadata = new Dictionary<string, object>
            {
                { ".tag", item.IsFolder ? "folder" : "file" },
                { "name", item.Name },
                { "id", "id:" + item.Id },
                { "path_lower", item.Path.ToLowerInvariant() },
                { "path_display", item.Path }
            };
            // File metadata here has no content_hash, and client_modified is the upload time even
            // when the upload arg sets client_modified. Dropbox returns a content_hash and keeps
            // the client_modified it was sent.
            if (!item.IsFolder)
            {
                metadata["client_modified"] = item.Modified.ToString("yyyy-MM-dd'T'HH:mm:ss'Z'");
                metadata["server_modified"] = metadata["client_modified"];
                metadata["rev"] = "0" + item.Version.ToString("x8");
                metadata["size"] = item.Data.Length;
                metadata["is_downloadable"] = true;
            }
            return metadata;
        }

        private static string Cursor(string path, bool recursive, int offset, int limit)
        {
            return Convert.ToBase64String(Encoding.UTF8.GetBytes(path + "\n" + recursive + "\n" + offset + "\n" + limit));
        }

        private static bool Flag(Dictionary<string, object> arg, string name)
        {
            return arg.ContainsKey(name) && arg[name] is bool && (bool)arg[name];
        }

        private static void Error(Exchange x, string summary, string tag, string reason)
        {
            x.Json(409, new Dictionary<string, object>
            {
                { "error_summary", summary },
                { "error", new Dictionary<string, object> { { ".tag", tag }, { tag, new Dictionary<string, object> { { ".tag", reason } } } } }
            });
        }
    }
}
