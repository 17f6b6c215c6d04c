// Stands in for OneDrive through Microsoft Graph v1.0 (graph.microsoft.com): items of /me/drive (or
// /drives/{id}) addressed as /root, /root:{path}: or /items/{id}, with children (paged by $top and
// @odata.nextLink), folder creation, PATCH (rename and move, If-Match), DELETE, content download and
// small PUT upload, and upload sessions (createUploadSession, then PUT with Content-Range).
// Conflict behaviour fail / replace / rename as the request asks. Files are kept in memory.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;

namespace CloudHttpServers
{
    /// <summary>
    /// OneDrive (Graph) stand-in; point the client's Endpoint at <see cref="StandInServer.Url"/>.
    /// </summary>
    public sealed class OneDriveServer : StandInServer
    {
        private readonly ItemTree tree = new ItemTree(true, "STANDINROOT");
        private readonly Dictionary<string, Session> sessions = new Dictionary<string, Session>();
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
            if (x.Path.StartsWith("/upload/session/", StringComparison.Ordinal))
            {
                UploadPart(x, x.Path.Substring("/upload/session/".Length));
                return;
            }
            Match route = Regex.Match(x.Path, @"^/v1\.0/(?:me/drive|drives/[^/]+)(?:/root|/items/(?<id>[^/:]+))(?::(?<path>[^:]*):?)?(?:/(?<action>[A-Za-z]+))?/?$");
            if (!route.Success)
            {
                return;
            }
            Item base_ = route.Groups["id"].Success ? tree.FindId(route.Groups["id"].Value) : tree.Root;
            if (base_ == null)
            {
                Error(x, 404, "itemNotFound", "Item not found");
                return;
            }
            string path = route.Groups["path"].Value;
            string action = route.Groups["action"].Success ? route.Groups["action"].Value : "";
            Item item = tree.Find(base_.Path + "/" + path);
            if (action == "content" && x.Method == "PUT" || action == "createUploadSession")
            {
                // The addressed item is the file to write; it need not exist yet.
                string parentPath, name;
                ItemTree.Split(base_.Path + "/" + path, out parentPath, out name);
                Item parent = tree.Find(parentPath);
                if (parent == null || !parent.IsFolder)
                {
                    Error(x, 404, "itemNotFound", "Parent folder not found");
                    return;
                }
                string behavior = action == "content" ? x.Param("@microsoft.graph.conflictBehavior", "replace") : Behavior(x.JsonBody());
                if (!Resolve(x, parent, ref name, behavior))
                {
                    return;
                }
                if (action == "content")
                {
                    x.Json(201, Resource(Write(parent, name, x.Body)));
                    return;
                }
                string id = "u" + (++nextSession);
                // Sessions are kept until completed or deleted, and the expirationDateTime given
                // out is never enforced, unlike Graph, where sessions expire.
                sessions[id] = new Session { Parent = parent, Name = name };
                x.Json(200, new Dictionary<string, object>
                {
                    { "uploadUrl", Url + "/upload/session/" + id },
                    { "expirationDateTime", Rfc3339(DateTime.UtcNow.AddDays(1)) },
                    { "nextExpectedRanges", new[] { "0-" } }
                });
                return;
            }
            if (item == null)
            {
                Error(x, 404, "itemNotFound", "Item not found");
                return;
            }
            switch (x.Method + " " + action)
            {
                case "GET ":
                    x.Json(200, Resource(item));
                    return;
                case "GET children":
                    Children(x, item);
                    return;
                case "POST children":
                    Dictionary<string, object> folder = x.JsonBody();
                    string folderName = (string)folder["name"];
                    if (Resolve(x, item, ref folderName, Behavior(folder)))
                    {
                        x.Json(201, Resource(tree.Child(item, folderName) ?? tree.Add(item, folderName, true, null)));
                    }
                    return;
                case "GET content":
                    // The bytes are returned directly with a fixed media type, where Graph answers
                    // a content request with a 302 redirect to a pre-authenticated download URL.
                    x.Content(item.Data, "application/octet-stream");
                    return;
                case "DELETE ":
                    if (item != tree.Root && Matches(x, item))
                    {
                        tree.Remove(item);
                        x.Status(204);
                    }
                    return;
                case "PATCH ":
                    Patch(x, item);
                    return;
            }
        }

        private void Children(Exchange x, Item item)
        {
            int top = int.Parse(x.Param("$top", "200"));
            int skip = int.Parse(x.Param("$skiptoken", "0"));
            Dictionary<string, object> page = new Dictionary<string, object>
            {
                { "value", item.Children.Skip(skip).Take(top).Select(Resource).ToArray() }
            };
            if (skip + top < item.Children.Count)
            {
                page["@odata.nextLink"] = Url + "/v1.0/me/drive/items/" + item.Id + "/children?$top=" + top + "&$skiptoken=" + (skip + top);
            }
            x.Json(200, page);
        }

        private void Patch(Exchange x, Item item)
        {
            if (!Matches(x, item))
            {
                return;
            }
            Dictionary<string, object> body = x.JsonBody();
            Item parent = item.Parent;
            Dictionary<string, object> reference = body.ContainsKey("parentReference") ? (Dictionary<string, object>)body["parentReference"] : null;
            if (reference != null && reference.ContainsKey("id"))
            {
                parent = tree.FindId((string)reference["id"]);
            }
            else if (reference != null && reference.ContainsKey("path"))
            {
                string path = (string)reference["path"];
                parent = tree.Find(path.Substring(path.IndexOf(':') + 1));
            }
            if (parent == null)
            {
                Error(x, 404, "itemNotFound", "Parent folder not found");
                return;
            }
            string name = body.ContainsKey("name") ? (string)body["name"] : item.Name;
            Item existing = tree.Child(parent, name);
            if (existing != null && existing != item)
            {
                if (!Resolve(x, parent, ref name, Behavior(body)))
                {
                    return;
                }
                existing = tree.Child(parent, name);
                if (existing != null)
                {
                    tree.Remove(existing);
                }
            }
            tree.Move(item, parent, name);
            x.Json(200, Resource(item));
        }

        private void UploadPart(Exchange x, string id)
        {
            Session session;
            if (!sessions.TryGetValue(id, out session))
            {
                Error(x, 404, "itemNotFound", "Upload session not found");
                return;
            }
            if (x.Method == "DELETE")
            {
                sessions.Remove(id);
                x.Status(204);
                return;
            }
            // Fragments of any size are accepted here; Graph requires every fragment but the last
            // to be a multiple of 320 KiB.
            Match range = Regex.Match(x.Header("Content-Range") ?? "", @"bytes (\d+)-(\d+)/(\d+)");
            if (!range.Success || long.Parse(range.Groups[1].Value) != session.Data.Length)
            {
                Error(x, 416, "invalidRange", "The Content-Range does not follow the bytes received");
                return;
            }
            session.Data.Write(x.Body, 0, x.Body.Length);
            if (session.Data.Length < long.Parse(range.Groups[3].Value))
            {
                x.Json(202, new Dictionary<string, object>
                {
                    { "expirationDateTime", Rfc3339(DateTime.UtcNow.AddDays(1)) },
                    { "nextExpectedRanges", new[] { session.Data.Length + "-" } }
                });
                return;
            }
            sessions.Remove(id);
            x.Json(201, Resource(Write(session.Parent, session.Name, session.Data.ToArray())));
        }

        private Item Write(Item parent, string name, byte[] data)
        {
            Item item = tree.Child(parent, name);
            if (item == null)
            {
                return tree.Add(parent, name, false, data);
            }
            item.Write(data);
            return item;
        }

        private static string Behavior(Dictionary<string, object> body)
        {
            if (body.ContainsKey("item"))
            {
                body = (Dictionary<string, object>)body["item"];
            }
            return body.ContainsKey("@microsoft.graph.conflictBehavior") ? (string)body["@microsoft.graph.conflictBehavior"] : "fail";
        }

        /// <summary>
        /// Applies the conflict behaviour to a name in a folder; false when the request failed.
        /// </summary>
        private bool Resolve(Exchange x, Item parent, ref string name, string behavior)
        {
            Item existing = tree.Child(parent, name);
            if (existing == null)
            {
                return true;
            }
            if (behavior == "rename")
            {
                name = tree.FreeName(parent, name);
                return true;
            }
            if (behavior == "replace")
            {
                if (existing.IsFolder)
                {
                    tree.Remove(existing);
                }
                return true;
            }
            Error(x, 409, "nameAlreadyExists", "An item with the same name already exists under the parent");
            return false;
        }

        private static bool Matches(Exchange x, Item item)
        {
            string match = x.Header("If-Match");
            if (match == null || match == "*" || match == ETag(item))
            {
                return true;
            }
            Error(x, 412, "preconditionFailed", "ETag does not match current item's value");
            return false;
        }

        private static string ETag(Item item)
        {
            return "\"{" + item.Id + "}," + item.Version + "\"";
        }

        private Dictionary<string, object> Resource(Item item)
        {
            Dictionary<string, object> times = new Dictionary<string, object>
            {
                { "createdDateTime", Rfc3339(item.Created) },
                { "lastModifiedDateTime", Rfc3339(item.Modified) }
            };
            // The resource has no cTag and, for files, no @microsoft.graph.downloadUrl, both of
            // which Graph items carry.
            Dictionary<string, object> resource = new Dictionary<string, object>
            {
                { "id", item.Id },
                { "name", item == tree.Root ? "root" : item.Name },
                { "eTag", ETag(item) },
                { "createdDateTime", times["createdDateTime"] },
                { "lastModifiedDateTime", times["lastModifiedDateTime"] },
                { "size", item.IsFolder ? tree.All(item).Sum(i => (long)i.Data.Length) : item.Data.Length },
                { "fileSystemInfo", times }
            };
            if (item.Parent != null)
            {
                // The driveId is a fixed value rather than the id of a real drive.
                resource["parentReference"] = new Dictionary<string, object>
                {
                    { "driveId", "standin" },
                    { "id", item.Parent.Id },
                    { "path", "/drive/root:" + item.Parent.Path }
                };
            }
            if (item.IsFolder)
            {
                resource["folder"] = new Dictionary<string, object> { { "childCount", item.Children.Count } };
            }
            else
            {
                resource["file"] = new Dictionary<string, object> { { "mimeType", item.MimeType } };
            }
            return resource;
        }

        private static void Error(Exchange x, int status, string code, string message)
        {
            x.Json(status, new Dictionary<string, object>
            {
                { "error", new Dictionary<string, object> { { "code", code }, { "message", message } } }
            });
        }

        private sealed class Session
        {
            public Item Parent;
            public string Name;
            public MemoryStream Data = new MemoryStream();
        }
    }
}
