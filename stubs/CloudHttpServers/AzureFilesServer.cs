// Stands in for the Azure Files REST service ({account}.file.core.windows.net, path-style here): the
// share, directory and file routes that App's Azure Files client sends (list shares, create and
// delete a share, create, delete and list a directory, create a file, put a range, get a file with
// Range, get its properties, delete it), over HttpListener on a free 127.0.0.1 port. Each request's
// SharedKey signature is checked against the account and key given; shares, directories and files
// are kept as folders and files under a temporary folder. Errors answer with the x-ms-error-code
// header and an XML <Error> body.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Security.Cryptography;
using System.Text;

namespace CloudHttpServers
{
    /// <summary>
    /// An Azure Files service on 127.0.0.1: create it, point the client at <see cref="StandInServer.Url"/>
    /// (shares are its first path segment), dispose it.
    /// </summary>
    public sealed class AzureFilesServer : StandInServer
    {
        /// <summary>
        /// Listings in this stub return at most 1000 entries per page, and a larger, zero or
        /// missing maxresults falls back to that; Azure Files returns up to 5000.
        /// </summary>
        private const int PageSize = 1000;
        private readonly string account;
        private readonly byte[] key;
        private readonly string root;

        /// <summary>
        /// Starts the server on a free loopback port for one account and its base64 key.
        /// </summary>
        public AzureFilesServer(string account, string key)
        {
            this.account = account;
            this.key = Convert.FromBase64String(key);
            root = Path.Combine(Path.GetTempPath(), "azurefiles-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(root);
        }

        /// <summary>
        /// Stops the server and removes its files.
        /// </summary>
        public override void Dispose()
        {
            base.Dispose();
            try
            {
                Directory.Delete(root, true);
            }
            catch (IOException)
            {
            }
        }

        /// <inheritdoc />
        protected override void Handle(Exchange x)
        {
            x.SetHeader("x-ms-version", x.Header("x-ms-version") ?? "");
            try
            {
                CheckSignature(x.Request);
                Route(x);
            }
            catch (Exception e)
            {
                ServiceError error = e as ServiceError ?? new ServiceError(500, "InternalError", e.Message);
                x.SetHeader("x-ms-error-code", error.Code);
                if (x.Method == "HEAD")
                {
                    x.Status(error.Status);
                    return;
                }
                WriteBody(x, error.Status, "<?xml version=\"1.0\" encoding=\"utf-8\"?><Error><Code>" + error.Code + "</Code><Message>" + Escape(error.Message) + "</Message></Error>");
            }
        }

        private void Route(Exchange x)
        {
            string[] parts = RawPath(x.Request).Trim('/').Split('/').Select(Uri.UnescapeDataString).ToArray();
            string restype = x.Param("restype");
            string comp = x.Param("comp");
            string method = x.Method;
            if (parts.Length == 1 && parts[0] == "")
            {
                if (method != "GET" || comp != "list")
                {
                    throw new ServiceError(400, "InvalidQueryParameterValue", "Only comp=list is served at the account.");
                }
                string[] shares = Directory.GetDirectories(root).Select(Path.GetFileName).ToArray();
                WriteList(x, "<EnumerationResults ServiceEndpoint=\"" + Url + "/\">", "Shares", shares,
                    name => "<Share><Name>" + Escape(name) + "</Name><Properties><Last-Modified>"
                        + Directory.GetLastWriteTimeUtc(Path.Combine(root, name)).ToString("R") + "</Last-Modified></Properties></Share>");
                return;
            }
            string share = Path.Combine(root, CheckName(parts[0]));
            if (parts.Length == 1 && restype == "share")
            {
                if (method == "PUT")
                {
                    if (Directory.Exists(share))
                    {
                        throw new ServiceError(409, "ShareAlreadyExists", "The specified share already exists.");
                    }
                    Directory.CreateDirectory(share);
                    x.Status(201);
                    return;
                }
                if (method == "DELETE")
                {
                    RequireShare(share);
                    Directory.Delete(share, true);
                    x.Status(202);
                    return;
                }
            }
            RequireShare(share);
            string path = share;
            for (int i = 1; i < parts.Length; i++)
            {
                path = Path.Combine(path, CheckName(parts[i]));
            }
            string parent = Path.GetDirectoryName(path);
            if (restype == "directory")
            {
                if (method == "GET" && comp == "list")
                {
                    if (!Directory.Exists(path))
                    {
                        throw new ServiceError(404, "ResourceNotFound", "The specified resource does not exist.");
                    }
                    string prefix = x.Param("prefix") ?? "";
                    string[] names = Directory.GetFileSystemEntries(path).Select(Path.GetFileName).Where(n => n.StartsWith(prefix, StringComparison.Ordinal)).ToArray();
                    WriteList(x, "<EnumerationResults ServiceEndpoint=\"" + Url + "/\" ShareName=\"" + Escape(parts[0])
                        + "\" DirectoryPath=\"" + Escape(string.Join("/", parts.Skip(1))) + "\">", "Entries", names,
                        name => Directory.Exists(Path.Combine(path, name))
                            ? "<Directory><Name>" + Escape(name) + "</Name><Properties /></Directory>"
                            : "<File><Name>" + Escape(name) + "</Name><Properties><Content-Length>" + new FileInfo(Path.Combine(path, name)).Length + "</Content-Length></Properties></File>");
                    return;
                }
                if (method == "PUT" && parts.Length > 1)
                {
                    if (!Directory.Exists(parent))
                    {
                        throw new ServiceError(404, "ParentNotFound", "The specified parent path does not exist.");
                    }
                    if (Directory.Exists(path) || File.Exists(path))
                    {
                        throw new ServiceError(409, "ResourceAlreadyExists", "The specified resource already exists.");
                    }
                    Directory.CreateDirectory(path);
                    x.Status(201);
                    return;
                }
                if (method == "DELETE" && parts.Length > 1)
                {
                    if (!Directory.Exists(path))
                    {
                        throw new ServiceError(404, "ResourceNotFound", "The specified resource does not exist.");
                    }
                    if (Directory.EnumerateFileSystemEntries(path).Any())
                    {
                        throw new ServiceError(409, "DirectoryNotEmpty", "The specified directory is not empty.");
                    }
                    Directory.Delete(path);
                    x.Status(202);
                    return;
                }
                throw new ServiceError(400, "UnsupportedHttpVerb", "The resource doesn't support the specified HTTP verb.");
            }
            if (parts.Length < 2)
            {
                throw new ServiceError(400, "InvalidUri", "A file path is required.");
            }
            if (method == "PUT" && comp == "range")
            {
                PutRange(x, path);
            }
            else if (method == "PUT")
            {
                if (x.Header("x-ms-type") != "file")
                {
                    throw new ServiceError(400, "MissingRequiredHeader", "x-ms-type: file is required.");
                }
                long length;
                if (!long.TryParse(x.Header("x-ms-content-length"), NumberStyles.Integer, CultureInfo.InvariantCulture, out length) || length < 0)
                {
                    throw new ServiceError(400, "MissingRequiredHeader", "x-ms-content-length is required.");
                }
                if (!Directory.Exists(parent))
                {
                    throw new ServiceError(404, "ParentNotFound", "The specified parent path does not exist.");
                }
                if (Directory.Exists(path))
                {
                    throw new ServiceError(409, "ResourceTypeMismatch", "A directory has this name.");
                }
                using (FileStream file = new FileStream(path, FileMode.Create))
                {
                    file.SetLength(length);
                }
                x.Status(201);
            }
            else if (method == "GET" || method == "HEAD")
            {
                if (!File.Exists(path))
                {
                    throw new ServiceError(404, "ResourceNotFound", "The specified resource does not exist.");
                }
                GetFile(x, path);
            }
            else if (method == "DELETE")
            {
                if (!File.Exists(path))
                {
                    throw new ServiceError(404, "ResourceNotFound", "The specified resource does not exist.");
                }
                File.Delete(path);
                x.Status(202);
            }
            else
            {
                throw new ServiceError(400, "UnsupportedHttpVerb", "The resource doesn't support the specified HTTP verb.");
            }
        }

        private static void PutRange(Exchange x, string path)
        {
            if (!File.Exists(path))
            {
                throw new ServiceError(404, "ResourceNotFound", "The specified resource does not exist.");
            }
            long start;
            long end;
            if (!ParseRange(x.Header("x-ms-range") ?? x.Header("Range"), out start, out end))
            {
                throw new ServiceError(400, "MissingRequiredHeader", "x-ms-range is required.");
            }
            using (FileStream file = new FileStream(path, FileMode.Open))
            {
                if (end >= file.Length)
                {
                    throw new ServiceError(416, "InvalidRange", "The range is past the end of the file.");
                }
                file.Position = start;
                if (x.Header("x-ms-write") == "clear")
                {
                    file.Write(new byte[end - start + 1], 0, (int)(end - start + 1));
                }
                else
                {
                    // This stub sets no size limit on one range and ignores Content-MD5. Azure
                    // Files takes at most 4 MiB per Put Range and rejects a body that does not
                    // match its Content-MD5.
                    if (x.Body.Length != end - start + 1)
                    {
                        throw new ServiceError(400, "InvalidHeaderValue", "The body length does not match the range.");
                    }
                    file.Write(x.Body, 0, x.Body.Length);
                }
            }
            x.Status(201);
        }

        private static void GetFile(Exchange x, string path)
        {
            byte[] data = File.ReadAllBytes(path);
            long start = 0;
            long end = data.Length - 1;
            int status = 200;
            string range = x.Header("x-ms-range") ?? x.Header("Range");
            if (range != null && ParseRange(range, out start, out end))
            {
                end = Math.Min(end, data.Length - 1);
                if (start >= data.Length)
                {
                    throw new ServiceError(416, "InvalidRange", "The range is past the end of the file.");
                }
                status = 206;
                x.SetHeader("Content-Range", "bytes " + start + "-" + end + "/" + data.Length);
            }
            x.SetHeader("x-ms-type", "File");
            x.SetHeader("Last-Modified", File.GetLastWriteTimeUtc(path).ToString("R"));
            x.Bytes(status, data.Skip((int)start).Take((int)(end - start + 1)).ToArray(), "application/octet-stream");
        }

        private static bool ParseRange(string range, out long start, out long end)
        {
            start = 0;
            end = long.MaxValue;
            if (range == null || !range.StartsWith("bytes="))
            {
                return false;
            }
            string[] bounds = range.Substring(6).Split('-');
            start = long.Parse(bounds[0], CultureInfo.InvariantCulture);
            if (bounds.Length > 1 && bounds[1].Length > 0)
            {
                end = long.Parse(bounds[1], CultureInfo.InvariantCulture);
            }
            return end >= start;
        }

        private void WriteList(Exchange x, string open, string element, string[] names, Func<string, string> describe)
        {
            string marker = x.Param("marker") ?? "";
            int max = PageSize;
            int.TryParse(x.Param("maxresults"), NumberStyles.Integer, CultureInfo.InvariantCulture, out max);
            if (max <= 0 || max > PageSize)
            {
                max = PageSize;
            }
            List<string> sorted = names.Where(n => string.CompareOrdinal(n, marker) >= 0).OrderBy(n => n, StringComparer.Ordinal).ToList();
            StringBuilder xml = new StringBuilder("<?xml version=\"1.0\" encoding=\"utf-8\"?>");
            xml.Append(open).Append("<Marker>").Append(Escape(marker)).Append("</Marker><MaxResults>").Append(max).Append("</MaxResults><").Append(element).Append('>');
            foreach (string name in sorted.Take(max))
            {
                xml.Append(describe(name));
            }
            xml.Append("</").Append(element).Append("><NextMarker>").Append(sorted.Count > max ? Escape(sorted[max]) : "").Append("</NextMarker></EnumerationResults>");
            WriteBody(x, 200, xml.ToString());
        }

        private static void WriteBody(Exchange x, int status, string xml)
        {
            x.Bytes(status, Encoding.UTF8.GetBytes(xml), "application/xml");
        }

        /// <summary>
        /// Rebuilds the SharedKey string to sign (Blob/Queue/File form) and compares signatures.
        /// </summary>
        private void CheckSignature(HttpListenerRequest request)
        {
            string authorization = request.Headers["Authorization"] ?? "";
            string prefix = "SharedKey " + account + ":";
            // Only SharedKey authorization for the one account is accepted in this stub. Azure
            // Storage also accepts shared access signatures and other schemes, which get a 403
            // here.
            if (!authorization.StartsWith(prefix, StringComparison.Ordinal))
            {
                throw new ServiceError(403, "NoAuthenticationInformation", "SharedKey authorization is required.");
            }
            string length = request.Headers["Content-Length"];
            StringBuilder text = new StringBuilder(request.HttpMethod).Append('\n');
            text.Append(request.Headers["Content-Encoding"]).Append('\n');
            text.Append(request.Headers["Content-Language"]).Append('\n');
            text.Append(length == "0" ? "" : length).Append('\n');
            foreach (string name in new[] { "Content-MD5", "Content-Type", "Date", "If-Modified-Since", "If-Match", "If-None-Match", "If-Unmodified-Since", "Range" })
            {
                text.Append(request.Headers[name]).Append('\n');
            }
            foreach (string name in request.Headers.AllKeys.Select(k => k.ToLowerInvariant()).Where(k => k.StartsWith("x-ms-")).OrderBy(k => k, StringComparer.Ordinal))
            {
                text.Append(name).Append(':').Append(request.Headers[name].Trim()).Append('\n');
            }
            text.Append('/').Append(account).Append(RawPath(request));
            string query = request.Url.Query.TrimStart('?');
            SortedDictionary<string, List<string>> parameters = new SortedDictionary<string, List<string>>(StringComparer.Ordinal);
            foreach (string pair in query.Split(new[] { '&' }, StringSplitOptions.RemoveEmptyEntries))
            {
                int eq = pair.IndexOf('=');
                string name = Uri.UnescapeDataString(eq < 0 ? pair : pair.Substring(0, eq)).ToLowerInvariant();
                if (!parameters.ContainsKey(name))
                {
                    parameters[name] = new List<string>();
                }
                parameters[name].Add(eq < 0 ? "" : Uri.UnescapeDataString(pair.Substring(eq + 1)));
            }
            foreach (KeyValuePair<string, List<string>> parameter in parameters)
            {
                parameter.Value.Sort(StringComparer.Ordinal);
                text.Append('\n').Append(parameter.Key).Append(':').Append(string.Join(",", parameter.Value));
            }
            string expected;
            using (HMACSHA256 hmac = new HMACSHA256(key))
            {
                expected = Convert.ToBase64String(hmac.ComputeHash(Encoding.UTF8.GetBytes(text.ToString())));
            }
            // This stub does not compare Date or x-ms-date with the clock, while Azure Storage
            // refuses requests whose time is more than 15 minutes off.
            if (authorization.Substring(prefix.Length) != expected)
            {
                throw new ServiceError(403, "AuthenticationFailed", "Server failed to authenticate the request. The string to sign was: " + text.ToString().Replace("\n", "\\n"));
            }
        }

        private static string RawPath(HttpListenerRequest request)
        {
            string raw = request.RawUrl;
            int query = raw.IndexOf('?');
            return query < 0 ? raw : raw.Substring(0, query);
        }

        private static void RequireShare(string share)
        {
            if (!Directory.Exists(share))
            {
                throw new ServiceError(404, "ShareNotFound", "The specified share does not exist.");
            }
        }

        private static string CheckName(string name)
        {
            // Names here are only checked for emptiness, the dot names and a few characters. Azure
            // Files also requires share names of 3 to 63 lowercase letters, digits and hyphens,
            // which this stub does not enforce.
            if (name.Length == 0 || name == "." || name == ".." || name.IndexOfAny(new[] { '\\', '"', ':', '|', '<', '>', '*', '?' }) >= 0)
            {
                throw new ServiceError(400, "InvalidResourceName", "The specifed resource name contains invalid characters.");
            }
            return name;
        }

        private static string Escape(string text)
        {
            return System.Security.SecurityElement.Escape(text);
        }
    }
}
