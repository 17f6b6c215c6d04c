// Shared plumbing of the HTTP stand-ins for the cloud services (Google Drive, OneDrive, Dropbox,
// Backblaze B2, WebHDFS, Box, Azure Files): an HttpListener on 127.0.0.1 at a free port, one request
// at a time, and an in-memory tree of folders and files. Written from the requests the App clients send.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using System.Web.Script.Serialization;

namespace CloudHttpServers
{
    /// <summary>
    /// A stand-in server listening on http://127.0.0.1 at a free port; Dispose stops it.
    /// </summary>
    public abstract class StandInServer : IDisposable
    {
        private readonly HttpListener listener = new HttpListener();
        private readonly Thread thread;

        /// <summary>
        /// Starts listening on a free loopback port.
        /// </summary>
        protected StandInServer()
        {
            TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            Port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            listener.Prefixes.Add(Url + "/");
            listener.Start();
            thread = new Thread(Serve) { IsBackground = true };
            thread.Start();
        }

        /// <summary>
        /// The port the server listens on.
        /// </summary>
        public int Port { get; private set; }

        /// <summary>
        /// The server's base URL, e.g. http://127.0.0.1:40123 (no trailing slash).
        /// </summary>
        public string Url
        {
            get { return "http://127.0.0.1:" + Port; }
        }

        /// <summary>
        /// Answers one request.
        /// </summary>
        protected abstract void Handle(Exchange exchange);

        private void Serve()
        {
            while (listener.IsListening)
            {
                HttpListenerContext context;
                try
                {
                    context = listener.GetContext();
                }
                catch (Exception)
                {
                    return;
                }
                Exchange exchange = null;
                try
                {
                    exchange = new Exchange(context);
                    Handle(exchange);
                }
                catch (Exception e)
                {
                    try
                    {
                        exchange.Text(500, e.Message);
                    }
                    catch (Exception)
                    {
                    }
                }
                finally
                {
                    if (exchange != null)
                    {
                        exchange.Close();
                    }
                }
            }
        }

        /// <summary>
        /// Stops the server.
        /// </summary>
        public virtual void Dispose()
        {
            try
            {
                listener.Stop();
                listener.Close();
            }
            catch (ObjectDisposedException)
            {
            }
        }

        /// <summary>
        /// Formats a time as RFC 3339 in UTC.
        /// </summary>
        public static string Rfc3339(DateTime time)
        {
            return time.ToUniversalTime().ToString("yyyy-MM-dd'T'HH:mm:ss.fff'Z'");
        }
    }

    /// <summary>
    /// One request and its answer.
    /// </summary>
    public sealed class Exchange
    {
        private static readonly JavaScriptSerializer Serializer = new JavaScriptSerializer { MaxJsonLength = int.MaxValue };
        private readonly HttpListenerContext context;
        private bool answered;

        /// <summary>
        /// Reads the request line, query and body.
        /// </summary>
        public Exchange(HttpListenerContext context)
        {
            this.context = context;
            Method = context.Request.HttpMethod.ToUpperInvariant();
            string raw = context.Request.RawUrl;
            int start = raw.IndexOf("://", StringComparison.Ordinal);
            if (start >= 0)
            {
                raw = raw.Substring(raw.IndexOf('/', start + 3));
            }
            int question = raw.IndexOf('?');
            Path = Uri.UnescapeDataString(question < 0 ? raw : raw.Substring(0, question));
            Query = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            if (question >= 0)
            {
                foreach (string pair in raw.Substring(question + 1).Split('&'))
                {
                    if (pair.Length == 0)
                    {
                        continue;
                    }
                    int equals = pair.IndexOf('=');
                    string name = Decode(equals < 0 ? pair : pair.Substring(0, equals));
                    Query[name] = equals < 0 ? "" : Decode(pair.Substring(equals + 1));
                }
            }
            using (MemoryStream body = new MemoryStream())
            {
                if (context.Request.HasEntityBody)
                {
                    context.Request.InputStream.CopyTo(body);
                }
                Body = body.ToArray();
            }
        }

        /// <summary>
        /// The request as received.
        /// </summary>
        public HttpListenerRequest Request
        {
            get { return context.Request; }
        }

        /// <summary>
        /// The request method in capitals.
        /// </summary>
        public string Method { get; private set; }

        /// <summary>
        /// The decoded path of the request URL.
        /// </summary>
        public string Path { get; private set; }

        /// <summary>
        /// The decoded query parameters.
        /// </summary>
        public Dictionary<string, string> Query { get; private set; }

        /// <summary>
        /// The request body.
        /// </summary>
        public byte[] Body { get; private set; }

        /// <summary>
        /// A request header, or null.
        /// </summary>
        public string Header(string name)
        {
            return context.Request.Headers[name];
        }

        /// <summary>
        /// A query parameter, or the given default.
        /// </summary>
        public string Param(string name, string otherwise = null)
        {
            string value;
            return Query.TryGetValue(name, out value) ? value : otherwise;
        }

        /// <summary>
        /// The body parsed as a JSON object (empty when there is no body).
        /// </summary>
        public Dictionary<string, object> JsonBody()
        {
            return ParseJson(Encoding.UTF8.GetString(Body));
        }

        /// <summary>
        /// Parses a JSON object (empty for empty text).
        /// </summary>
        public static Dictionary<string, object> ParseJson(string text)
        {
            if (string.IsNullOrWhiteSpace(text))
            {
                return new Dictionary<string, object>();
            }
            return Serializer.Deserialize<Dictionary<string, object>>(text);
        }

        /// <summary>
        /// Writes a value as JSON text.
        /// </summary>
        public static string ToJson(object value)
        {
            return Serializer.Serialize(value);
        }

        /// <summary>
        /// Sets a response header.
        /// </summary>
        public void SetHeader(string name, string value)
        {
            context.Response.Headers[name] = value;
        }

        /// <summary>
        /// Answers with a status and a body.
        /// </summary>
        public void Bytes(int status, byte[] data, string contentType)
        {
            answered = true;
            HttpListenerResponse response = context.Response;
            response.StatusCode = status;
            if (contentType != null)
            {
                response.ContentType = contentType;
            }
            response.ContentLength64 = data.Length;
            if (Method != "HEAD" && data.Length > 0)
            {
                response.OutputStream.Write(data, 0, data.Length);
            }
        }

        /// <summary>
        /// Answers with a JSON body.
        /// </summary>
        public void Json(int status, object value)
        {
            Bytes(status, Encoding.UTF8.GetBytes(ToJson(value)), "application/json; charset=utf-8");
        }

        /// <summary>
        /// Answers with a text body.
        /// </summary>
        public void Text(int status, string text)
        {
            Bytes(status, Encoding.UTF8.GetBytes(text), "text/plain; charset=utf-8");
        }

        /// <summary>
        /// Answers with a status and no body.
        /// </summary>
        public void Status(int status)
        {
            Bytes(status, new byte[0], null);
        }

        /// <summary>
        /// Answers with file content, honouring a "Range: bytes=first-[last]" header (206).
        /// </summary>
        public void Content(byte[] data, string contentType)
        {
            string range = Header("Range");
            if (range != null && range.StartsWith("bytes=", StringComparison.OrdinalIgnoreCase))
            {
                string[] ends = range.Substring(6).Split('-');
                long first = long.Parse(ends[0]);
                long last = ends.Length > 1 && ends[1].Length > 0 ? Math.Min(long.Parse(ends[1]), data.Length - 1) : data.Length - 1;
                if (first >= data.Length)
                {
                    SetHeader("Content-Range", "bytes */" + data.Length);
                    Status(416);
                    return;
                }
                SetHeader("Content-Range", "bytes " + first + "-" + last + "/" + data.Length);
                Bytes(206, data.Skip((int)first).Take((int)(last - first + 1)).ToArray(), contentType);
                return;
            }
            Bytes(200, data, contentType);
        }

        /// <summary>
        /// Ends the answer (an unanswered request gets 404).
        /// </summary>
        public void Close()
        {
            try
            {
                if (!answered)
                {
                    Text(404, "No route for " + Method + " " + Path);
                }
                context.Response.Close();
            }
            catch (Exception)
            {
            }
        }

        private static string Decode(string text)
        {
            return Uri.UnescapeDataString(text.Replace('+', ' '));
        }
    }

    /// <summary>
    /// An error a stand-in answers with its service's status and error code.
    /// </summary>
    public sealed class ServiceError : Exception
    {
        /// <summary>
        /// The HTTP status.
        /// </summary>
        public readonly int Status;

        /// <summary>
        /// The service's error code.
        /// </summary>
        public readonly string Code;

        /// <summary>
        /// An error with its status, code and message.
        /// </summary>
        public ServiceError(int status, string code, string message) : base(message)
        {
            Status = status;
            Code = code;
        }
    }

    /// <summary>
    /// A folder or file of a stand-in's tree.
    /// </summary>
    public sealed class Item
    {
        /// <summary>
        /// The item's id.
        /// </summary>
        public string Id;

        /// <summary>
        /// The item's name ("" for the root).
        /// </summary>
        public string Name = "";

        /// <summary>
        /// True for a folder.
        /// </summary>
        public bool IsFolder;

        /// <summary>
        /// A file's content.
        /// </summary>
        public byte[] Data = new byte[0];

        /// <summary>
        /// The time of creation.
        /// </summary>
        public DateTime Created = DateTime.UtcNow;

        /// <summary>
        /// The time of the last change.
        /// </summary>
        public DateTime Modified = DateTime.UtcNow;

        /// <summary>
        /// A file's media type.
        /// </summary>
        public string MimeType = "application/octet-stream";

        /// <summary>
        /// True once the item is moved to the trash.
        /// </summary>
        public bool Trashed;

        /// <summary>
        /// Counts the changes of the item.
        /// </summary>
        public int Version = 1;

        /// <summary>
        /// The containing folder (null for the root).
        /// </summary>
        public Item Parent;

        /// <summary>
        /// The items of a folder, in order of creation.
        /// </summary>
        public List<Item> Children = new List<Item>();

        /// <summary>
        /// The path from the root: "" for the root, "/a/b" below it.
        /// </summary>
        public string Path
        {
            get { return Parent == null ? "" : Parent.Path + "/" + Name; }
        }

        /// <summary>
        /// Replaces a file's content.
        /// </summary>
        public void Write(byte[] data)
        {
            Data = data;
            Modified = DateTime.UtcNow;
            Version++;
        }
    }

    /// <summary>
    /// A tree of folders and files addressed by path or id.
    /// </summary>
    public sealed class ItemTree
    {
        private readonly StringComparison comparison;
        private int nextId;

        /// <summary>
        /// Creates an empty tree; names compare with or without case.
        /// </summary>
        public ItemTree(bool ignoreCase, string rootId)
        {
            comparison = ignoreCase ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal;
            Root = new Item { Id = rootId, IsFolder = true };
        }

        /// <summary>
        /// The root folder.
        /// </summary>
        public Item Root { get; private set; }

        /// <summary>
        /// The child of a folder by name, or null.
        /// </summary>
        public Item Child(Item folder, string name)
        {
            return folder.Children.FirstOrDefault(c => string.Equals(c.Name, name, comparison));
        }

        /// <summary>
        /// The item at a slash-separated path ("" or "/" is the root), or null.
        /// </summary>
        public Item Find(string path)
        {
            Item item = Root;
            foreach (string part in (path ?? "").Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries))
            {
                item = item.IsFolder ? Child(item, part) : null;
                if (item == null)
                {
                    return null;
                }
            }
            return item;
        }

        /// <summary>
        /// The item with an id, or null.
        /// </summary>
        public Item FindId(string id)
        {
            return All(Root).FirstOrDefault(i => i.Id == id);
        }

        /// <summary>
        /// The item and everything below it.
        /// </summary>
        public IEnumerable<Item> All(Item item)
        {
            yield return item;
            foreach (Item child in item.Children.ToList())
            {
                foreach (Item below in All(child))
                {
                    yield return below;
                }
            }
        }

        /// <summary>
        /// Adds a folder or file to a folder.
        /// </summary>
        public Item Add(Item folder, string name, bool isFolder, byte[] data)
        {
            Item item = new Item { Id = "id" + (++nextId).ToString("D6"), Name = name, IsFolder = isFolder, Data = data ?? new byte[0], Parent = folder };
            folder.Children.Add(item);
            folder.Modified = DateTime.UtcNow;
            return item;
        }

        /// <summary>
        /// The folder at a path, creating the missing folders; null when a file is in the way.
        /// </summary>
        public Item MakeFolders(string path)
        {
            Item item = Root;
            foreach (string part in path.Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries))
            {
                Item child = Child(item, part) ?? Add(item, part, true, null);
                if (!child.IsFolder)
                {
                    return null;
                }
                item = child;
            }
            return item;
        }

        /// <summary>
        /// Removes an item with everything below it.
        /// </summary>
        public void Remove(Item item)
        {
            item.Parent.Children.Remove(item);
            item.Parent.Modified = DateTime.UtcNow;
        }

        /// <summary>
        /// Moves an item into a folder under a name.
        /// </summary>
        public void Move(Item item, Item folder, string name)
        {
            Remove(item);
            item.Parent = folder;
            item.Name = name;
            item.Modified = DateTime.UtcNow;
            item.Version++;
            folder.Children.Add(item);
        }

        /// <summary>
        /// A free name in a folder made from the given one by adding " (n)" before the extension.
        /// </summary>
        public string FreeName(Item folder, string name)
        {
            int dot = name.LastIndexOf('.');
            string stem = dot > 0 ? name.Substring(0, dot) : name;
            string extension = dot > 0 ? name.Substring(dot) : "";
            string candidate = name;
            for (int n = 1; Child(folder, candidate) != null; n++)
            {
                candidate = stem + " (" + n + ")" + extension;
            }
            return candidate;
        }

        /// <summary>
        /// Splits a path into its parent path and last name.
        /// </summary>
        public static void Split(string path, out string parent, out string name)
        {
            string trimmed = path.TrimEnd('/');
            int slash = trimmed.LastIndexOf('/');
            parent = slash < 0 ? "" : trimmed.Substring(0, slash);
            name = trimmed.Substring(slash + 1);
        }
    }
}
