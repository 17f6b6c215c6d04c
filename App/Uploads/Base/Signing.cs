/*
 * Computes request digests and Azure Storage signatures. RequestContext2 hashes one input (bytes,
 * a file path or a stream) with an algorithm chosen by numeric id, and stores the result as raw
 * bytes or ASCII hex. Each input setter clears the other two, so the input set last is the one
 * hashed. RequestSigner builds a Shared Key string to sign from the method, standard headers,
 * sorted x-ms- headers, the account-qualified path and the sorted query, then HMAC-SHA256s it with
 * the base64-decoded account key. SignSas signs a fixed sequence of SAS query fields the same way;
 * credentials must be set before either call.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace App.Uploads
{
    /// <summary>
    /// Streaming digest of a body given as bytes, a file or a stream: MD5, SHA-1 or the SHA-2
    /// family, as raw bytes or lower-case hex.
    /// </summary>
    internal class RequestContext2
    {
        /// <summary>
        /// Default id 2 selects SHA-256 in Create; Reset restores it.
        /// </summary>
        private int algorithm = 2;
        private bool hex = true;
        /// <summary>
        /// Only affects stream input; a file input is opened and closed by Compute itself.
        /// </summary>
        private bool closeInput = true;
        private byte[] data;
        private string file = "";
        private TransferStream stream;
        /// <summary>
        /// Stays empty until Compute succeeds, so GetResult before Compute returns zero bytes.
        /// </summary>
        private byte[] result = new byte[0];

        public RequestContext2(object owner, object context) { }

        /// <summary>Resets inputs and options (hex output, stream closed after use).</summary>
        public void Reset() { algorithm = 2; hex = true; closeInput = true; data = null; file = ""; stream = null; result = new byte[0]; }

        /// <summary>Platform-hash flag (the platform providers are always used here).</summary>
        public void SetUsePlatformHash(bool value) { }

        /// <summary>Sets the algorithm id (0 SHA-1, 1 SHA-224, 2 SHA-256, 3 SHA-384, 4 SHA-512, 7 MD5) or a "Name=Value" option.</summary>
        public void Configure(object option)
        {
            string text = option as string;
            // A non-string option is taken as the algorithm id, e.g. a boxed 4 selects SHA-512; a
            // non-numeric value makes Convert throw.
            if (text == null) { algorithm = Convert.ToInt32(option, CultureInfo.InvariantCulture); return; }
            ConfigProperty p = new ConfigProperty(text);
            // Any other option name is ignored without error.
            if (p.IsNamed("CloseInputStreamAfterProcessing")) closeInput = p.GetBoolValue();
        }

        /// <summary>Hex (true) or raw (false) output.</summary>
        public void SetHexOutput(bool value) { hex = value; }

        /// <summary>Input bytes.</summary>
        public void SetInputData(byte[] value) { data = value; file = ""; stream = null; }

        /// <summary>Input file.</summary>
        public void SetInputFile(string path) { file = path ?? ""; data = null; stream = null; }

        /// <summary>Input stream (read from its current position).</summary>
        public void SetInputStream(TransferStream value) { stream = value; data = null; file = ""; }

        /// <summary>Computes the digest.</summary>
        public void Compute()
        {
            using (HashAlgorithm h = Create())
            {
                byte[] digest;
                // The order of these checks only matters if more than one input is set, which the
                // setters prevent; with no input the digest of zero bytes is returned.
                if (data != null) digest = h.ComputeHash(data);
                else if (file.Length > 0) using (FileStream f = File.OpenRead(file)) digest = h.ComputeHash(f);
                else if (stream != null) { digest = h.ComputeHash(stream); if (closeInput) stream.Close(); }
                else digest = h.ComputeHash(new byte[0]);
                // In hex mode a 32-byte SHA-256 digest becomes 64 ASCII bytes of lower-case hex
                // text.
                result = hex ? Encoding.ASCII.GetBytes(Codec.ToHex(digest)) : digest;
            }
        }

        /// <summary>The digest (hex text bytes in hex mode).</summary>
        public byte[] GetResult() { return result; }

        private HashAlgorithm Create()
        {
            // Compute calls this before reading any input, so an unlisted id throws
            // ProviderException 202 without touching the file or stream.
            switch (algorithm)
            {
                case 0: return SHA1.Create();
                case 3: return SHA384.Create();
                case 4: return SHA512.Create();
                case 7: return MD5.Create();
                case 2: return SHA256.Create();
                default: throw new ProviderException(202, "Unsupported hash algorithm " + algorithm + ".");
            }
        }
    }

    /// <summary>
    /// Azure Storage Shared Key and service SAS signer.
    /// </summary>
    internal class RequestSigner
    {
        private string account = "";
        /// <summary>
        /// Kept as base64 text and decoded on every Hmac call, so a bad key fails only at signing
        /// time.
        /// </summary>
        private string key = "";
        /// <summary>
        /// Applies to one Sign call only; Sign clears it at the end.
        /// </summary>
        private long contentLength;
        private string lastStringToSign = "";

        public RequestSigner(object config) { }

        /// <summary>Account name and base64 account key.</summary>
        public void SetCredentials(string accountName, string accountKey) { account = accountName ?? ""; key = accountKey ?? ""; }

        /// <summary>Content length of the next signed request (0 = none).</summary>
        public void SetContentLength(long value) { contentLength = value; }

        /// <summary>The string signed last.</summary>
        public string GetLastStringToSign() { return lastStringToSign; }

        /// <summary>Appends a blob path with each segment URL-encoded.</summary>
        public static void AppendEncodedPath(string path, TextBuilder url)
        {
            string[] segments = path.Split('/');
            for (int i = 0; i < segments.Length; i++)
            {
                if (i > 0) url.AppendChar('/');
                url.AppendEncoded(segments[i]);
            }
        }

        /// <summary>
        /// Signs a request with Shared Key: adds x-ms-date when missing and writes
        /// "SharedKey account:signature" to authorization.
        /// </summary>
        public void Sign(string method, string url, EntryList query, EntryList headers, TextBuilder authorization)
        {
            // The date header is added before the x-ms- headers are collected, so it is included
            // in the signature; the "R" format gives the RFC 1123 form.
            if (Find(headers, "x-ms-date") == null)
            {
                HeaderEntry date = new HeaderEntry();
                date.SetName("x-ms-date");
                date.SetValue(DateTime.UtcNow.ToString("R", CultureInfo.InvariantCulture));
                headers.Add(date);
            }
            StringBuilder stringToSign = new StringBuilder();
            stringToSign.Append(method.ToUpperInvariant()).Append('\n');
            stringToSign.Append(Value(headers, "Content-Encoding")).Append('\n');
            stringToSign.Append(Value(headers, "Content-Language")).Append('\n');
            // A zero length produces an empty line rather than "0".
            stringToSign.Append(contentLength > 0 ? contentLength.ToString(CultureInfo.InvariantCulture) : "").Append('\n');
            stringToSign.Append(Value(headers, "Content-MD5")).Append('\n');
            stringToSign.Append(Value(headers, "Content-Type")).Append('\n');
            stringToSign.Append(Value(headers, "Date")).Append('\n');
            foreach (string name in new[] { "If-Modified-Since", "If-Match", "If-None-Match", "If-Unmodified-Since", "Range" })
                stringToSign.Append(Value(headers, name)).Append('\n');
            // Names are lowercased, trimmed and sorted ordinally; if two headers share a name, the
            // later one overwrites the earlier.
            SortedDictionary<string, string> ms = new SortedDictionary<string, string>(StringComparer.Ordinal);
            foreach (HeaderEntry h in headers)
            {
                string name = h.GetName().ToLowerInvariant().Trim();
                if (name.StartsWith("x-ms-")) ms[name] = h.GetValue().Trim();
            }
            foreach (KeyValuePair<string, string> h in ms) stringToSign.Append(h.Key).Append(':').Append(h.Value).Append('\n');
            stringToSign.Append('/').Append(account).Append(PathOf(url));
            // Query names are lowercased and grouped; values are sorted ordinally and joined with
            // commas, e.g. comp=list gives the line "comp:list". Unlike header values, query
            // values are not trimmed.
            SortedDictionary<string, List<string>> q = new SortedDictionary<string, List<string>>(StringComparer.Ordinal);
            foreach (HeaderEntry p in query)
            {
                string name = p.GetName().ToLowerInvariant();
                List<string> values;
                if (!q.TryGetValue(name, out values)) q[name] = values = new List<string>();
                values.Add(p.GetValue());
            }
            foreach (KeyValuePair<string, List<string>> p in q)
            {
                p.Value.Sort(StringComparer.Ordinal);
                stringToSign.Append('\n').Append(p.Key).Append(':').Append(string.Join(",", p.Value));
            }
            // Cleared so that a later request does not inherit this request's length.
            contentLength = 0;
            authorization.Assign("SharedKey " + account + ":" + Hmac(stringToSign.ToString()));
        }

        /// <summary>Signs a service SAS for a resource ("container" or "container/blob") and writes the signature.</summary>
        public void SignSas(string service, string resource, EntryList query, TextBuilder signature)
        {
            StringBuilder stringToSign = new StringBuilder();
            stringToSign.Append(Value(query, "sp")).Append('\n');
            stringToSign.Append(Value(query, "st")).Append('\n');
            stringToSign.Append(Value(query, "se")).Append('\n');
            // The resource line follows the three permission and time fields; rsct is appended
            // last with no trailing newline.
            stringToSign.Append('/').Append(service).Append('/').Append(account).Append('/').Append(resource).Append('\n');
            foreach (string name in new[] { "si", "sip", "spr", "sv", "sr", "snapshot", "rscc", "rscd", "rsce", "rscl" })
                stringToSign.Append(Value(query, name)).Append('\n');
            stringToSign.Append(Value(query, "rsct"));
            signature.Assign(Hmac(stringToSign.ToString()));
        }

        private string Hmac(string text)
        {
            // Saved before the key is decoded, so GetLastStringToSign still shows the text when
            // the key turns out not to be base64.
            lastStringToSign = text;
            byte[] secret;
            try { secret = Convert.FromBase64String(key); }
            catch (FormatException) { throw new ProviderException(603, "The access key must be base64."); }
            using (HMACSHA256 mac = new HMACSHA256(secret))
                return Convert.ToBase64String(mac.ComputeHash(Encoding.UTF8.GetBytes(text)));
        }

        private static string PathOf(string url)
        {
            int start = url.IndexOf("://", StringComparison.Ordinal);
            start = start < 0 ? 0 : url.IndexOf('/', start + 3);
            if (start < 0) return "/";
            // Any query part is cut off here, since the query is signed separately in canonical
            // form.
            int end = url.IndexOf('?', start);
            return end < 0 ? url.Substring(start) : url.Substring(start, end - start);
        }

        private static HeaderEntry Find(EntryList list, string name)
        {
            // The name comparison ignores case, and the first match wins.
            foreach (HeaderEntry e in list) if (string.Equals(e.GetName(), name, StringComparison.OrdinalIgnoreCase)) return e;
            return null;
        }

        private static string Value(EntryList list, string name)
        {
            HeaderEntry e = Find(list, name);
            // A missing entry yields an empty string, so that field's line in the string to sign
            // is left blank.
            return e == null ? "" : e.GetValue().Trim();
        }
    }
}
