// Stands in for the Box content API (api.box.com/2.0 and upload.box.com/api/2.0): the folder and
// file routes that App's Box client sends (list a folder's items, folder and file info, create,
// rename, delete folders and files, download a file with Range, upload a new file or a new version
// as multipart/form-data), over HttpListener on a free 127.0.0.1 port. Items and their contents are
// kept in memory; folder "0" is the root. Requests must carry "Authorization: Bearer <token>" when a
// token is given. Errors answer with Box's JSON error object.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;

namespace CloudHttpServers
{
    /// <summary>
    /// A Box content API on 127.0.0.1: create it, point the client at <see cref="StandInServer.Url"/>
    /// (API routes under /2.0, uploads under /api/2.0), dispose it.
    /// </summary>
    public sealed class BoxServer : StandInServer
    {
        private sealed class Item
        {
            public string Id;
            public string Name;
            public string ParentId;
            public bool IsFolder;
            public byte[] Content = new byte[0];
            public DateTime Modified = DateTime.UtcNow;
            public int Version = 1;
        }

        private readonly Dictionary<string, Item> items = new Dictionary<string, Item>();
        private readonly string token;
        private int nextId = 1000;

        /// <summary>
        /// Starts the server on a free loopback port; a non-empty token is required as bearer token.
        /// </summary>
        public BoxServer(string token)
        {
            this.token = token;
            items["0"] = new Item { Id = "0", Name = "All Files", IsFolder = true };
        }

        /// <inheritdoc />
        protected override void Handle(Exchange x)
        {
            try
            {
                // The bearer check runs only when a non-empty token was given to this stub,
                // whereas Box itself answers 401 to any request without a valid access token.
                if (!string.IsNullOrEmpty(token) && x.Header("Authorization") != "Bearer " + token)
                {
                    throw new ServiceError(401, "unauthorized", "Missing or wrong bearer token.");
                }
                Route(x);
            }
            catch (Exception e)
            {
                ServiceError error = e as ServiceError ?? new ServiceError(500, "internal_server_error", e.Message);
                x.Json(error.Status, new Dictionary<string, object>
                {
                    { "type", "error" }, { "status", error.Status }, { "code", error.Code }, { "message", error.Message }
                });
            }
        }

        private void Route(Exchange x)
        {
            string[] parts = x.Path.Trim('/').Split('/');
            string method = x.Method;
            int n = parts.Length;
            if (n >= 4 && parts[0] == "api" && parts[1] == "2.0" && parts[2] == "files" && method == "POST")
            {
                Upload(x, n == 4 && parts[3] == "content" ? null : parts[3]);
                return;
            }
            if (n < 2 || parts[0] != "2.0")
            {
                throw new ServiceError(404, "not_found", "No such route.");
            }
            bool folders = parts[1] == "folders";
            if (!folders && parts[1] != "files")
            {
                throw new ServiceError(404, "not_found", "No such route.");
            }
            if (n == 2 && folders && method == "POST")
            {
                Dictionary<string, object> body = ReadJson(x);
                Item parent = Find(ParentId(body), true);
                Item folder = Add(parent, (string)body["name"], true);
                x.Json(201, Describe(folder));
                return;
            }
            if (n < 3)
            {
                throw new ServiceError(405, "method_not_allowed", "Method not allowed.");
            }
            Item item = Find(parts[2], folders);
            if (n == 4 && folders && parts[3] == "items" && method == "GET")
            {
                ListItems(x, item);
            }
            else if (n == 4 && !folders && parts[3] == "content" && method == "GET")
            {
                Download(x, item);
            }
            else if (n == 3 && method == "GET")
            {
                x.Json(200, Describe(item));
            }
            else if (n == 3 && method == "PUT")
            {
                Dictionary<string, object> body = ReadJson(x);
                if (body.ContainsKey("name"))
                {
                    string name = (string)body["name"];
                    CheckName(name);
                    CheckFree(item.ParentId, name, item.Id);
                    item.Name = name;
                    item.Modified = DateTime.UtcNow;
                }
                x.Json(200, Describe(item));
            }
            else if (n == 3 && method == "DELETE")
            {
                if (item.Id == "0")
                {
                    throw new ServiceError(403, "access_denied_insufficient_permissions", "The root folder cannot be deleted.");
                }
                bool children = items.Values.Any(i => i.ParentId == item.Id);
                if (children && x.Param("recursive") != "true")
                {
                    throw new ServiceError(400, "folder_not_empty", "The folder is not empty.");
                }
                Remove(item);
                x.Status(204);
            }
            else
            {
                throw new ServiceError(405, "method_not_allowed", "Method not allowed.");
            }
        }

        private void ListItems(Exchange x, Item folder)
        {
            int offset = ParseInt(x.Param("offset"), 0);
            int limit = Math.Min(ParseInt(x.Param("limit"), 100), 1000);
            List<Item> children = items.Values.Where(i => i.ParentId == folder.Id)
                .OrderBy(i => i.IsFolder ? 0 : 1).ThenBy(i => i.Name, StringComparer.Ordinal).ToList();
            x.Json(200, new Dictionary<string, object>
            {
                { "total_count", children.Count },
                { "entries", children.Skip(offset).Take(limit).Select(Describe).ToArray() },
                { "offset", offset },
                { "limit", limit }
            });
        }

        private static void Download(Exchange x, Item file)
        {
            byte[] data = file.Content;
            long start = 0;
            long end = data.Length - 1;
            int status = 200;
            string range = x.Header("Range");
            if (!string.IsNullOrEmpty(range) && range.StartsWith("bytes="))
            {
                string[] bounds = range.Substring(6).Split('-');
                start = long.Parse(bounds[0], CultureInfo.InvariantCulture);
                if (bounds.Length > 1 && bounds[1].Length > 0)
                {
                    end = Math.Min(end, long.Parse(bounds[1], CultureInfo.InvariantCulture));
                }
                if (start > end)
                {
                    throw new ServiceError(416, "requested_range_not_satisfiable", "The range is past the end of the file.");
                }
                status = 206;
                x.SetHeader("Content-Range", "bytes " + start + "-" + end + "/" + data.Length);
            }
            x.Bytes(status, data.Skip((int)start).Take((int)(end - start + 1)).ToArray(), "application/octet-stream");
        }

        private void Upload(Exchange x, string fileId)
        {
            Dictionary<string, object> attributes = null;
            byte[] content = null;
            foreach (KeyValuePair<string, byte[]> part in ReadMultipart(x))
            {
                if (part.Key == "attributes")
                {
                    attributes = Exchange.ParseJson(Encoding.UTF8.GetString(part.Value));
                }
                else if (part.Key == "file")
                {
                    content = part.Value;
                }
            }
            if (content == null)
            {
                throw new ServiceError(400, "bad_request", "The file part is missing.");
            }
            Item file;
            // In this stub a new version takes no name from the attributes part, and no If-Match
            // header is compared. Box can rename the file from attributes.name and answers 412
            // when If-Match does not match the current etag.
            if (fileId != null)
            {
                file = Find(fileId, false);
                file.Version++;
            }
            else
            {
                if (attributes == null || !attributes.ContainsKey("name"))
                {
                    throw new ServiceError(400, "bad_request", "The attributes part is missing.");
                }
                file = Add(Find(ParentId(attributes), true), (string)attributes["name"], false);
            }
            file.Content = content;
            file.Modified = DateTime.UtcNow;
            x.Json(201, new Dictionary<string, object>
            {
                { "total_count", 1 }, { "entries", new object[] { Describe(file) } }
            });
        }

        private Item Find(string id, bool folder)
        {
            Item item;
            if (!items.TryGetValue(id, out item) || item.IsFolder != folder)
            {
                throw new ServiceError(404, "not_found", "Item " + id + " not found.");
            }
            return item;
        }

        private Item Add(Item parent, string name, bool folder)
        {
            CheckName(name);
            CheckFree(parent.Id, name, null);
            Item item = new Item { Id = (nextId++).ToString(CultureInfo.InvariantCulture), Name = name, ParentId = parent.Id, IsFolder = folder };
            items[item.Id] = item;
            return item;
        }

        private void Remove(Item item)
        {
            foreach (Item child in items.Values.Where(i => i.ParentId == item.Id).ToList())
            {
                Remove(child);
            }
            items.Remove(item.Id);
        }

        private static void CheckName(string name)
        {
            // No length limit is checked here, while Box rejects names longer than 255 characters.
            if (string.IsNullOrEmpty(name) || name.Contains("/") || name.Contains("\\") || name == "." || name == "..")
            {
                throw new ServiceError(400, "item_name_invalid", "Item name invalid.");
            }
        }

        private void CheckFree(string parentId, string name, string exceptId)
        {
            Item other = items.Values.FirstOrDefault(i => i.ParentId == parentId && i.Id != exceptId
                && string.Equals(i.Name, name, StringComparison.OrdinalIgnoreCase));
            if (other != null)
            {
                throw new ServiceError(409, "item_name_in_use", "Item with the same name already exists.");
            }
        }

        private static string ParentId(Dictionary<string, object> body)
        {
            Dictionary<string, object> parent = body.ContainsKey("parent") ? body["parent"] as Dictionary<string, object> : null;
            if (parent == null || !parent.ContainsKey("id"))
            {
                throw new ServiceError(400, "bad_request", "parent.id is required.");
            }
            return Convert.ToString(parent["id"], CultureInfo.InvariantCulture);
        }

        private Dictionary<string, object> Describe(Item item)
        {
            // Only these fields are sent, and a fields query parameter is never read; Box also
            // returns other fields, such as sequence_id and, for files, sha1.
            Dictionary<string, object> result = new Dictionary<string, object>
            {
                { "type", item.IsFolder ? "folder" : "file" },
                { "id", item.Id },
                { "etag", item.Version.ToString(CultureInfo.InvariantCulture) },
                { "name", item.Name },
                { "size", item.IsFolder ? items.Values.Where(i => i.ParentId == item.Id).Sum(i => (long)i.Content.Length) : item.Content.Length },
                { "modified_at", item.Modified.ToString("yyyy-MM-dd'T'HH:mm:ss'+00:00'", CultureInfo.InvariantCulture) }
            };
            if (item.ParentId != null)
            {
                result["parent"] = new Dictionary<string, object> { { "type", "folder" }, { "id", item.ParentId } };
            }
            return result;
        }

        private static Dictionary<string, object> ReadJson(Exchange x)
        {
            Dictionary<string, object> body = x.Body.Length == 0 ? null : x.JsonBody();
            if (body == null)
            {
                throw new ServiceError(400, "bad_request", "A JSON body is required.");
            }
            return body;
        }

        private static List<KeyValuePair<string, byte[]>> ReadMultipart(Exchange x)
        {
            string type = x.Header("Content-Type") ?? "";
            int at = type.IndexOf("boundary=", StringComparison.OrdinalIgnoreCase);
            if (!type.StartsWith("multipart/form-data", StringComparison.OrdinalIgnoreCase) || at < 0)
            {
                throw new ServiceError(400, "bad_request", "multipart/form-data is required.");
            }
            byte[] boundary = Encoding.ASCII.GetBytes("--" + type.Substring(at + 9).Trim('"'));
            byte[] body = x.Body;
            List<KeyValuePair<string, byte[]>> parts = new List<KeyValuePair<string, byte[]>>();
            int start = IndexOf(body, boundary, 0);
            while (start >= 0)
            {
                int headersStart = start + boundary.Length + 2;
                int next = IndexOf(body, boundary, headersStart);
                if (next < 0)
                {
                    break;
                }
                int headersEnd = IndexOf(body, Encoding.ASCII.GetBytes("\r\n\r\n"), headersStart);
                string headers = Encoding.UTF8.GetString(body, headersStart, headersEnd - headersStart);
                int nameAt = headers.IndexOf("name=\"", StringComparison.OrdinalIgnoreCase);
                string name = nameAt < 0 ? "" : headers.Substring(nameAt + 6, headers.IndexOf('"', nameAt + 6) - nameAt - 6);
                int dataStart = headersEnd + 4;
                byte[] data = new byte[next - 2 - dataStart];
                Array.Copy(body, dataStart, data, 0, data.Length);
                parts.Add(new KeyValuePair<string, byte[]>(name, data));
                start = next;
            }
            return parts;
        }

        private static int IndexOf(byte[] data, byte[] pattern, int from)
        {
            for (int i = from; i <= data.Length - pattern.Length; i++)
            {
                int j = 0;
                while (j < pattern.Length && data[i + j] == pattern[j])
                {
                    j++;
                }
                if (j == pattern.Length)
                {
                    return i;
                }
            }
            return -1;
        }

        private static int ParseInt(string text, int fallback)
        {
            int value;
            return int.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, out value) ? value : fallback;
        }
    }
}
