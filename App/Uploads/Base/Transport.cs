using System;
using System.Globalization;
using System.IO;
using System.Net;
using System.Security.Cryptography.X509Certificates;
using System.Text;

namespace App.Uploads
{
    /// <summary>
    /// Root of the component chain: the runtime context, the timeout, the Config dispatcher and
    /// small string helpers shared by every client.
    /// </summary>
    internal class HttpClientBase
    {
        /// <summary>Empty byte array.</summary>
        public static readonly byte[] EmptyBytes = new byte[0];

        /// <summary>True when only platform (FIPS) crypto may be used.</summary>
        public static bool platformCryptoOnly = false;

        /// <summary>Runtime context passed on to helper components.</summary>
        protected internal object runtimeContext;

        /// <summary>Wildcard matcher for name masks.</summary>
        protected internal WildcardMatcher wildcardMatcher = new WildcardMatcher();

        private int timeoutSeconds = 60;

        public HttpClientBase(object component)
        {
            runtimeContext = component;
        }

        /// <summary>HTTP timeout in seconds (0 = none).</summary>
        public int GetTimeout() { return timeoutSeconds; }

        /// <summary>Sets the HTTP timeout in seconds.</summary>
        public virtual void SetTimeout(int seconds) { timeoutSeconds = seconds; }

        /// <summary>Config dispatcher: the value for a query, "" for a set.</summary>
        protected internal virtual string GetConfigurationValue(ConfigProperty property)
        {
            return "";
        }

        /// <summary>Runs a Config request ("Name=Value" sets, "Name" queries).</summary>
        public string Config(string request) { return GetConfigurationValue(new ConfigProperty(request)); }

        /// <summary>Interrupts the running request.</summary>
        public virtual void Cancel() { }

        /// <summary>Error event.</summary>
        public virtual void FireError(int code, string description) { }

        /// <summary>Log event.</summary>
        public virtual void FireLog(int level, string message, string type) { }

        /// <summary>Null-safe length.</summary>
        public int TextLength(string s) { return s == null ? 0 : s.Length; }
        public int SafeLength(string s) { return TextLength(s); }

        /// <summary>Ordinal comparison, 0 = equal (null counts as "").</summary>
        public int CompareStrings(string a, string b) { return string.CompareOrdinal(a ?? "", b ?? ""); }
        public int CompareText(string a, string b) { return CompareStrings(a, b); }

        /// <summary>Comparison ignoring case, 0 = equal.</summary>
        public int CompareIgnoreCase(string a, string b) { return string.Compare(a ?? "", b ?? "", StringComparison.OrdinalIgnoreCase); }
        public int CompareNoCase(string a, string b) { return CompareIgnoreCase(a, b); }

        /// <summary>Compares the first n characters, 0 = equal.</summary>
        public int ComparePrefix(string a, string b, int n) { return string.CompareOrdinal(a ?? "", 0, b ?? "", 0, n); }
        public int CompareStart(string a, string b, int n) { return ComparePrefix(a, b, n); }

        /// <summary>Parses an int (0 when not a number); a status line gives its code.</summary>
        public int ParseInt(string s) { int v; return int.TryParse((s ?? "").Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, out v) ? v : 0; }

        /// <summary>Parses a long (0 when not a number).</summary>
        public long ParseLong(string s) { long v; return long.TryParse((s ?? "").Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, out v) ? v : 0; }
    }

    /// <summary>Name of the root as seen by the signer and the clients.</summary>
    internal class TransferOptions : HttpClientBase
    {
        public TransferOptions(object owner) : base(owner) { }
    }

    /// <summary>Name of the root as seen by the storage clients.</summary>
    internal class StorageParser : TransferOptions
    {
        public StorageParser(object owner) : base(owner) { }
    }

    /// <summary>Holds the local host (interface address) requests go out from.</summary>
    internal class LocalHostClient : StorageParser
    {
        /// <summary>Current local host ("" = any).</summary>
        protected internal string localHost = "";

        public LocalHostClient(object owner) : base(owner) { }
    }

    /// <summary>Receives the SSL events of a client's connections (implemented by a client's owner).</summary>
    internal interface ISslEventSink
    {
        /// <summary>The server's certificate; set accept[0] to go on or stop.</summary>
        void FireSSLServerAuthentication(byte[] certEncoded, string certSubject, string certIssuer, string status, bool[] accept);

        /// <summary>SSL status text.</summary>
        void FireSSLStatus(string message);
    }

    /// <summary>Proxy settings of a client.</summary>
    internal class ProxySettings
    {
        /// <summary>Proxy host ("" = none).</summary>
        public string Server = "";
        /// <summary>Proxy port.</summary>
        public int Port = 80;
        /// <summary>Proxy user.</summary>
        public string User = "";
        /// <summary>Proxy password.</summary>
        public string Password = "";

        /// <summary>A copy of these settings.</summary>
        public object Snapshot() { return MemberwiseClone(); }

        /// <summary>Copies settings from a snapshot.</summary>
        public void Restore(object snapshot)
        {
            ProxySettings s = (ProxySettings)snapshot;
            Server = s.Server; Port = s.Port; User = s.User; Password = s.Password;
        }

        public override bool Equals(object obj)
        {
            ProxySettings s = obj as ProxySettings;
            return s != null && s.Server == Server && s.Port == Port && s.User == User && s.Password == Password;
        }

        public override int GetHashCode() { return (Server ?? "").GetHashCode() ^ Port; }

        /// <summary>The proxy for a request (null = none).</summary>
        internal IWebProxy ToWebProxy()
        {
            if (string.IsNullOrEmpty(Server)) return null;
            WebProxy proxy = new WebProxy(Server, Port);
            if (User.Length > 0) proxy.Credentials = new NetworkCredential(User, Password);
            return proxy;
        }
    }

    /// <summary>Firewall (tunnelling proxy) settings of a client.</summary>
    internal class FirewallSettings
    {
        /// <summary>Firewall host ("" = none).</summary>
        public string Host = "";
        /// <summary>Firewall port.</summary>
        public int Port = 0;
        /// <summary>Firewall user.</summary>
        public string User = "";
        /// <summary>Firewall password.</summary>
        public string Password = "";
    }

    /// <summary>An SSL certificate: the client's own, or the server's as last seen.</summary>
    internal class SslSettings
    {
        /// <summary>The certificate (null = none).</summary>
        public X509Certificate Certificate;
    }

    /// <summary>
    /// Plain HTTP client core on HttpWebRequest: one request at a time, body from memory, file or
    /// stream, response to memory, file or stream, with events for headers and transferred data.
    /// </summary>
    internal class HttpTransport : LocalHostClient
    {
        /// <summary>Byte counts per direction: [0] upload, [1] download.</summary>
        protected internal TransferCounter[] transferCounters = { new TransferCounter(), new TransferCounter() };

        /// <summary>Captured request headers of the last request (null when none).</summary>
        protected internal byte[] capturedRequestHeaders;

        /// <summary>Captured request body of the last request.</summary>
        protected internal ByteBuffer capturedRequestBody = new ByteBuffer();

        /// <summary>Request and response charsets.</summary>
        protected internal TextCodec charsets = new TextCodec();

        private string url = "";
        private string otherHeaders = "";
        private string authorization = "";
        private int authScheme = 0;
        private string user = "";
        private string password = "";
        private string contentType = "";
        private string customVerb = "";
        private byte[] body;
        private BodyRange bodyRange;
        protected string uploadFile = "";
        private TransferStream uploadStream;
        private string downloadFile = "";
        private bool appendDownload;
        protected TransferStream downloadStream;
        private long dataLimit;
        private int bufferSize = 65536;
        private int followRedirects = 1;
        private bool capture;
        private bool alwaysFireStartTransfer;
        private bool discardChunk;
        private bool maskSecrets = true;
        private ProxySettings proxy = new ProxySettings();
        private FirewallSettings firewall = new FirewallSettings();
        private SslSettings sslProvider;
        private SslSettings sslCert;
        private SslSettings serverCert = new SslSettings();
        private volatile HttpWebRequest current;
        private volatile bool interrupted;
        private int httpTimeout = 60;

        private string statusLine = "";
        private int statusCode;
        private string rawHeaders = "";
        private EntryList responseHeaders = new EntryList();
        private MemoryStream responseBody = new MemoryStream();
        private string responseContentType = "";
        private long transferred;

        private readonly ISslEventSink sslSink;

        public HttpTransport(object owner, object context) : base(context)
        {
            sslSink = owner as ISslEventSink;
        }

        // ---- request settings ----

        /// <summary>Sets the request URL.</summary>
        public void SetUrl(string value) { url = value ?? ""; }
        public void SetRequestUrl(string value) { SetUrl(value); }

        /// <summary>Extra request header lines ("Name: value\r\n").</summary>
        public string GetOtherHeaders() { return otherHeaders; }

        /// <summary>Sets the extra request header lines.</summary>
        public void SetOtherHeaders(string value) { otherHeaders = value ?? ""; }
        public void SetRequestHeaderText(string value) { SetOtherHeaders(value); }

        /// <summary>Authorization header value.</summary>
        public string GetAuthorization() { return authorization; }

        /// <summary>Sets the Authorization header value.</summary>
        public void SetAuthorization(string value) { authorization = value ?? ""; }

        /// <summary>Auth scheme for user/password: 0 Basic, 1 Digest, 2 proprietary, 3 none, 4 NTLM, 5 Negotiate.</summary>
        public void SetAuthScheme(int value) { authScheme = value; }

        /// <summary>HTTP user.</summary>
        public void SetUser(string value) { user = value ?? ""; }

        /// <summary>HTTP password.</summary>
        public void SetPassword(string value) { password = value ?? ""; }

        /// <summary>Request Content-Type.</summary>
        public string GetContentType() { return contentType; }

        /// <summary>Sets the request Content-Type.</summary>
        public void SetContentType(string value) { contentType = value ?? ""; }

        /// <summary>Custom verb used in place of PUT ("" = none).</summary>
        public void SetCustomVerb(string value) { customVerb = value ?? ""; }
        public void SetOperation(string value) { SetCustomVerb(value); }

        /// <summary>Request body.</summary>
        public void SetBody(byte[] data) { body = data; bodyRange = null; }

        /// <summary>Request body from a byte range.</summary>
        public void SetBody(BodyRange range) { bodyRange = range; body = null; }

        /// <summary>Request body from part of an array.</summary>
        public void SetRequestBody(byte[] data, int offset, int length) { SetBody(new BodyRange(data, offset, length)); }
        public void SetBody(byte[] data, int offset, int length) { SetRequestBody(data, offset, length); }

        /// <summary>Upload body from a stream (null detaches).</summary>
        public void SetUploadSource(TransferStream stream) { uploadStream = stream; }

        /// <summary>Download target file ("" detaches).</summary>
        public void SetDownloadFile(string path) { downloadFile = path ?? ""; }

        /// <summary>Appends to the download file instead of replacing it.</summary>
        public void SetAppendDownload(bool value) { appendDownload = value; }

        /// <summary>Download target stream (null detaches).</summary>
        public void SetDownloadTarget(TransferStream stream) { downloadStream = stream; }

        /// <summary>Stops a download after this many bytes (0 = no limit).</summary>
        public void SetDataLimit(long value) { dataLimit = value; }

        /// <summary>Transfer buffer size.</summary>
        public void SetBufferSize(int value) { bufferSize = Math.Max(1024, value); }

        /// <summary>Drops the data of the current transfer chunk (it reaches only the Transfer event).</summary>
        public void DiscardChunk() { discardChunk = true; }

        /// <summary>True when a target stream is left open after the transfer.</summary>
        public bool KeepStreamOpen() { return true; }
        /// <summary>True when the callers close a stream after the transfer; false, as streams are left open (a decrypting one is then finished instead).</summary>
        public bool ShouldCloseStream() { return !KeepStreamOpen(); }

        /// <summary>True when request and response are captured for the log.</summary>
        public bool IsCapturing() { return capture; }

        /// <summary>Redirect mode: 0 never follow, otherwise follow.</summary>
        public int GetFollowRedirects() { return followRedirects; }

        /// <summary>Sets the redirect mode.</summary>
        public void SetFollowRedirects(int value) { followRedirects = value; }

        /// <summary>Sets the HTTP timeout in seconds.</summary>
        public override void SetTimeout(int seconds) { base.SetTimeout(seconds); httpTimeout = seconds; }

        /// <summary>Aborts the running request.</summary>
        public void Abort()
        {
            interrupted = true;
            HttpWebRequest request = current;
            if (request != null) request.Abort();
        }

        /// <summary>Current proxy settings.</summary>
        public ProxySettings GetProxy() { return proxy; }

        /// <summary>Applies proxy settings.</summary>
        public void SetProxy(ProxySettings value) { proxy.Restore(value.Snapshot()); }

        /// <summary>Current firewall settings.</summary>
        public FirewallSettings GetFirewall() { return firewall; }

        /// <summary>Applies firewall settings.</summary>
        public void SetFirewall(FirewallSettings value) { firewall = value ?? new FirewallSettings(); }

        /// <summary>SSL provider settings.</summary>
        public void SetSslProvider(SslSettings value) { sslProvider = value; }

        /// <summary>Client SSL certificate.</summary>
        public void SetSslCert(SslSettings value) { sslCert = value; }

        /// <summary>Server certificate of the last secure request.</summary>
        public SslSettings GetServerCert() { return serverCert; }

        /// <summary>Closes kept connections (the next request opens a new one).</summary>
        public void Disconnect()
        {
            if (url.Length > 0)
            {
                try { ServicePointManager.FindServicePoint(new Uri(url)).CloseConnectionGroup(""); }
                catch (UriFormatException) { }
            }
        }

        /// <summary>Sets the local host requests go out from.</summary>
        public void SetLocalHost(string value) { localHost = value ?? ""; }

        // ---- response ----

        /// <summary>Response body in memory.</summary>
        public byte[] GetResponseBody() { return responseBody.ToArray(); }

        /// <summary>Status line of the last response.</summary>
        public string GetStatusLine() { return statusLine; }
        public string GetStatusCode() { return GetStatusLine(); }

        /// <summary>Resets the status line.</summary>
        public void SetResponseStatus(string value) { statusLine = value ?? ""; }

        /// <summary>Status code text of a status line ("HTTP/1.1 404 Not Found" gives "404").</summary>
        public string DescribeStatus(string line)
        {
            string[] parts = (line ?? "").Split(' ');
            return parts.Length > 1 ? parts[1] : "";
        }

        /// <summary>Raw response header lines.</summary>
        public string GetRawHeaders() { return rawHeaders; }

        /// <summary>Response headers (NamedValue items).</summary>
        public EntryList GetResponseHeaderList() { return responseHeaders; }

        /// <summary>Response Content-Type.</summary>
        public string GetResponseContentType() { return responseContentType; }

        /// <summary>2 when the response length was unknown (chunked), else 0.</summary>
        public int GetLengthState() { return transferCounters[1].contentLength <= 0 ? 2 : 0; }

        /// <summary>Bytes transferred so far in the current direction.</summary>
        public long GetTransferred() { return transferred; }

        // ---- verbs ----

        /// <summary>HTTP GET.</summary>
        public void Get(string value) { SetUrl(value); Execute("GET"); }

        /// <summary>HTTP POST.</summary>
        public void Post(string value) { SetUrl(value); Execute("POST"); }

        /// <summary>HTTP PUT.</summary>
        public void Put(string value) { SetUrl(value); Execute("PUT"); }

        /// <summary>HTTP DELETE.</summary>
        public void Delete(string value) { SetUrl(value); Execute("DELETE"); }

        /// <summary>HTTP HEAD.</summary>
        public void Head(string value) { SetUrl(value); Execute("HEAD"); }

        /// <summary>Performs the request: 1 GET, 2 POST, 3 HEAD, 5 PUT (or the custom verb), 6 DELETE.</summary>
        public void Perform(int verb)
        {
            switch (verb)
            {
                case 1: Execute("GET"); break;
                case 2: Execute("POST"); break;
                case 3: Execute("HEAD"); break;
                case 5: Execute(customVerb.Length > 0 ? customVerb : "PUT"); break;
                case 6: Execute("DELETE"); break;
                default: throw new ProviderException(202, "Invalid HTTP action.");
            }
        }

        // ---- events ----

        /// <summary>Start of a transfer in a direction (0 up, 1 down).</summary>
        public virtual void FireStartTransfer(int direction) { }

        /// <summary>Data transferred.</summary>
        public virtual void FireTransfer(int direction, long bytes, int percent, byte[] text) { }

        /// <summary>End of a transfer.</summary>
        public virtual void FireEndTransfer(int direction) { }

        /// <summary>A response header.</summary>
        public virtual void FireHeader(string field, string value) { }

        /// <summary>
        /// Raises SSLServerAuthentication for the server's certificate; the sink may accept a
        /// certificate the platform rejects. Returns whether the connection goes on.
        /// </summary>
        private bool AuthenticateServer(System.Security.Cryptography.X509Certificates.X509Certificate cert, System.Net.Security.SslPolicyErrors errors)
        {
            bool[] accept = { errors == System.Net.Security.SslPolicyErrors.None };
            if (cert != null && sslSink != null)
            {
                sslSink.FireSSLServerAuthentication(cert.GetRawCertData(), cert.Subject, cert.Issuer, accept[0] ? "OK" : errors.ToString(), accept);
                sslSink.FireSSLStatus(accept[0] ? "Server certificate accepted." : "Server certificate rejected: " + errors);
            }
            return accept[0];
        }

        /// <summary>True when secrets are masked in logged text (config MaskSensitiveData).</summary>
        public bool IsMaskingSecrets() { return maskSecrets; }

        /// <summary>Clears request and response state.</summary>
        public void ClearHttpState() { ResetHttp(); }

        /// <summary>Masks secrets in logged text.</summary>
        protected internal virtual string MaskAccessKey(string text) { return text; }

        /// <summary>Runs a Config request: AlwaysFireStartTransfer, FollowRedirects, Timeout, TransferredRequest.</summary>
        protected internal override string GetConfigurationValue(ConfigProperty p)
        {
            if (p.IsNamed("AlwaysFireStartTransfer")) { if (p.IsQuery()) return alwaysFireStartTransfer ? "True" : "False"; alwaysFireStartTransfer = p.GetBoolValue(); }
            else if (p.IsNamed("FollowRedirects")) { if (p.IsQuery()) return "" + followRedirects; followRedirects = p.GetIntValue(); }
            else if (p.IsNamed("MaskSensitiveData")) { if (p.IsQuery()) return maskSecrets ? "True" : "False"; maskSecrets = p.GetBoolValue(); }
            else if (p.IsNamed("Timeout")) { if (p.IsQuery()) return "" + GetTimeout(); SetTimeout(p.GetIntValue()); }
            else if (p.IsNamed("TransferredRequest")) { if (p.IsQuery()) return capture ? "ON" : "OFF"; capture = string.Equals(p.GetValue().Trim(), "on", StringComparison.OrdinalIgnoreCase) || p.GetBoolValue(); }
            else return base.GetConfigurationValue(p);
            return "";
        }

        /// <summary>Clears request and response state.</summary>
        protected void ResetHttp()
        {
            url = otherHeaders = authorization = user = password = contentType = customVerb = uploadFile = downloadFile = "";
            body = null; bodyRange = null; uploadStream = null; downloadStream = null; appendDownload = false;
            statusLine = rawHeaders = responseContentType = "";
            responseHeaders.Clear();
            responseBody.SetLength(0);
            transferCounters[0].contentLength = transferCounters[1].contentLength = 0;
        }

        private void Execute(string method)
        {
            interrupted = false;
            statusLine = rawHeaders = responseContentType = "";
            responseHeaders.Clear();
            responseBody.SetLength(0);
            transferCounters[0].contentLength = transferCounters[1].contentLength = 0;
            capturedRequestHeaders = null;
            capturedRequestBody.Clear();
            HttpWebResponse response = null;
            try
            {
                HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url);
                current = request;
                request.Method = method;
                request.AllowAutoRedirect = followRedirects != 0;
                request.Timeout = request.ReadWriteTimeout = httpTimeout > 0 ? httpTimeout * 1000 : System.Threading.Timeout.Infinite;
                request.KeepAlive = true;
                request.UserAgent = Codec.DefaultUserAgent();
                IWebProxy webProxy = proxy.ToWebProxy();
                if (webProxy == null && firewall.Host.Length > 0)
                {
                    WebProxy tunnel = new WebProxy(firewall.Host, firewall.Port);
                    if (firewall.User.Length > 0) tunnel.Credentials = new NetworkCredential(firewall.User, firewall.Password);
                    webProxy = tunnel;
                }
                request.Proxy = webProxy;
                if (localHost.Length > 0)
                {
                    IPAddress local = IPAddress.Parse(localHost);
                    request.ServicePoint.BindIPEndPointDelegate = (sp, remote, retry) => new IPEndPoint(local, 0);
                }
                if (sslCert != null && sslCert.Certificate != null) request.ClientCertificates.Add(sslCert.Certificate);
                request.ServerCertificateValidationCallback = (sender, cert, chain, errors) =>
                {
                    serverCert.Certificate = cert;
                    return AuthenticateServer(cert, errors);
                };
                ApplyHeaders(request);
                WriteBody(request, method);
                try
                {
                    response = (HttpWebResponse)request.GetResponse();
                }
                catch (WebException e)
                {
                    response = e.Response as HttpWebResponse;
                    if (response == null) throw;
                }
                ReadResponse(response, method);
            }
            catch (WebException e)
            {
                if (interrupted) throw new ProviderException(301, "Interrupted.");
                throw new ProviderException(e, e.Status == WebExceptionStatus.Timeout ? 301 : 0, e.Message);
            }
            catch (IOException e)
            {
                if (interrupted) throw new ProviderException(301, "Interrupted.");
                throw new ProviderException(e);
            }
            finally
            {
                if (response != null) response.Close();
                current = null;
            }
            if (statusCode >= 300)
                throw new ProviderException(statusCode, statusLine);
        }

        private void ApplyHeaders(HttpWebRequest request)
        {
            StringBuilder captured = new StringBuilder();
            captured.Append(request.Method).Append(' ').Append(url).Append(" HTTP/1.1\r\n");
            foreach (string line in otherHeaders.Split(new[] { "\r\n", "\n" }, StringSplitOptions.RemoveEmptyEntries))
            {
                int colon = line.IndexOf(':');
                if (colon <= 0) continue;
                SetHeader(request, line.Substring(0, colon).Trim(), line.Substring(colon + 1).Trim());
            }
            if (contentType.Length > 0) request.ContentType = contentType;
            if (authorization.Length > 0) request.Headers["Authorization"] = authorization;
            else if (user.Length > 0 && authScheme != 3)
            {
                if (authScheme == 0)
                    request.Headers["Authorization"] = "Basic " + Convert.ToBase64String(Encoding.UTF8.GetBytes(user + ":" + password));
                else
                    request.Credentials = new NetworkCredential(user, password);
            }
            foreach (string name in request.Headers.AllKeys)
                captured.Append(name).Append(": ").Append(MaskAccessKey(request.Headers[name])).Append("\r\n");
            if (capture) capturedRequestHeaders = Encoding.UTF8.GetBytes(captured.Append("\r\n").ToString());
        }

        private static void SetHeader(HttpWebRequest request, string name, string value)
        {
            switch (name.ToLowerInvariant())
            {
                case "content-type": request.ContentType = value; break;
                case "content-length": request.ContentLength = long.Parse(value, CultureInfo.InvariantCulture); break;
                case "user-agent": request.UserAgent = value; break;
                case "accept": request.Accept = value; break;
                case "host": request.Host = value; break;
                case "referer": request.Referer = value; break;
                case "expect": request.Expect = value; break;
                case "connection": if (string.Equals(value, "close", StringComparison.OrdinalIgnoreCase)) request.KeepAlive = false; break;
                case "date": request.Date = DateTime.Parse(value, CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal); break;
                case "if-modified-since": request.IfModifiedSince = DateTime.Parse(value, CultureInfo.InvariantCulture); break;
                case "transfer-encoding": request.SendChunked = true; break;
                case "range": AddRange(request, value); break;
                default: request.Headers[name] = value; break;
            }
        }

        private static void AddRange(HttpWebRequest request, string value)
        {
            // "bytes=first-last" or "bytes=first-"
            string spec = value.Substring(value.IndexOf('=') + 1);
            string[] ends = spec.Split('-');
            long first = long.Parse(ends[0], CultureInfo.InvariantCulture);
            if (ends.Length > 1 && ends[1].Length > 0) request.AddRange(first, long.Parse(ends[1], CultureInfo.InvariantCulture));
            else request.AddRange(first);
        }

        private void WriteBody(HttpWebRequest request, string method)
        {
            Stream source = null;
            bool ownSource = false;
            long length = 0;
            if (method == "GET" || method == "HEAD") { }
            else if (bodyRange != null && bodyRange.Count > 0) { source = new MemoryStream(bodyRange.Data, bodyRange.Offset, bodyRange.Count, false); length = bodyRange.Count; }
            else if (body != null && body.Length > 0) { source = new MemoryStream(body, false); length = body.Length; }
            else if (uploadStream != null) { source = uploadStream; length = uploadStream.CanSeek ? uploadStream.Length - uploadStream.Position : -1; }
            else if (uploadFile.Length > 0) { source = File.OpenRead(uploadFile); ownSource = true; length = source.Length; }
            if (source == null)
            {
                if (method == "POST" || method == "PUT" || method == "PATCH" || method == "MOVE") request.ContentLength = 0;
                if (alwaysFireStartTransfer) { FireStartTransfer(0); FireEndTransfer(0); }
                return;
            }
            try
            {
                if (length >= 0) request.ContentLength = length; else request.SendChunked = true;
                transferCounters[0].contentLength = Math.Max(length, 0);
                transferred = 0;
                FireStartTransfer(0);
                byte[] buffer = new byte[bufferSize];
                using (Stream output = request.GetRequestStream())
                {
                    int read;
                    while ((read = source.Read(buffer, 0, buffer.Length)) > 0)
                    {
                        if (interrupted) throw new ProviderException(301, "Interrupted.");
                        output.Write(buffer, 0, read);
                        if (capture) { byte[] all = new byte[capturedRequestBody.GetLength() + read]; Array.Copy(capturedRequestBody.GetStorage(), all, capturedRequestBody.GetLength()); Array.Copy(buffer, 0, all, capturedRequestBody.GetLength(), read); capturedRequestBody.Set(all); }
                        transferred += read;
                        byte[] chunk = new byte[read];
                        Array.Copy(buffer, chunk, read);
                        FireTransfer(0, transferred, length > 0 ? (int)(transferred * 100 / length) : 0, chunk);
                    }
                }
                FireEndTransfer(0);
            }
            finally
            {
                if (ownSource) source.Dispose();
            }
        }

        private void ReadResponse(HttpWebResponse response, string method)
        {
            statusCode = (int)response.StatusCode;
            statusLine = "HTTP/" + response.ProtocolVersion + " " + statusCode + " " + response.StatusDescription;
            StringBuilder raw = new StringBuilder();
            foreach (string name in response.Headers.AllKeys)
            {
                string value = response.Headers[name];
                raw.Append(name).Append(": ").Append(value).Append("\r\n");
                responseHeaders.Add(new NamedValue(name, value));
                FireHeader(name, value);
            }
            rawHeaders = raw.ToString();
            responseContentType = response.ContentType ?? "";
            transferCounters[1].contentLength = response.ContentLength > 0 ? response.ContentLength : 0;
            if (method == "HEAD") return;
            bool success = statusCode >= 200 && statusCode < 300;
            Stream target = responseBody;
            bool ownTarget = false;
            if (success && downloadStream != null) target = downloadStream;
            else if (success && downloadFile.Length > 0)
            {
                target = new FileStream(downloadFile, appendDownload ? FileMode.Append : FileMode.Create, FileAccess.Write);
                ownTarget = true;
            }
            try
            {
                transferred = 0;
                FireStartTransfer(1);
                byte[] buffer = new byte[bufferSize];
                using (Stream input = response.GetResponseStream())
                {
                    int read;
                    while ((read = input.Read(buffer, 0, buffer.Length)) > 0)
                    {
                        if (interrupted) throw new ProviderException(301, "Interrupted.");
                        if (dataLimit > 0 && transferred + read > dataLimit) read = (int)(dataLimit - transferred);
                        transferred += read;
                        byte[] chunk = new byte[read];
                        Array.Copy(buffer, chunk, read);
                        discardChunk = false;
                        FireTransfer(1, transferred, transferCounters[1].contentLength > 0 ? (int)(transferred * 100 / transferCounters[1].contentLength) : 0, chunk);
                        if (!discardChunk || !success) target.Write(buffer, 0, read);
                        if (dataLimit > 0 && transferred >= dataLimit) break;
                    }
                }
                FireEndTransfer(1);
            }
            finally
            {
                if (ownTarget) target.Dispose();
            }
        }
    }

    /// <summary>
    /// Adds the upload source file and the current download stream to the HTTP core.
    /// </summary>
    internal class TransferStatus : HttpTransport
    {
        public TransferStatus(object owner, object context) : base(owner, context) { }

        /// <summary>Sets the upload source file ("" detaches).</summary>
        public void SetUploadFile(string path) { uploadFile = path ?? ""; }

        /// <summary>Current download stream.</summary>
        public TransferStream GetDownloadTarget() { return downloadStream; }
    }

    /// <summary>
    /// HTTP engine under every REST client: reset, the Config dispatcher, interrupt and events.
    /// </summary>
    internal class TransferEngine : TransferStatus
    {
        public TransferEngine(object owner, object context) : base(owner, context) { }

        /// <summary>Resets all request and response state.</summary>
        public virtual void ResetTransfer() { ResetHttp(); }

        /// <summary>Config dispatcher: the value for a query, "" for a set.</summary>
        protected internal virtual string GetAttributeValue(ConfigProperty property) { return base.GetConfigurationValue(property); }

        protected internal override string GetConfigurationValue(ConfigProperty property) { return GetAttributeValue(property); }

        /// <summary>Interrupts the running request.</summary>
        public virtual void Interrupt() { Abort(); }

        public override void Cancel() { Interrupt(); }
    }
}
