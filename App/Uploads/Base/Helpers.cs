using System;
using System.ComponentModel;
using System.Drawing.Design;
using System.Globalization;
using System.IO;
using System.Security.Cryptography;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace App.Uploads
{
    /// <summary>
    /// Error with a numeric code, rethrown by the public types as IPWorksCloudException.
    /// </summary>
    internal class ProviderException : Exception
    {
        private readonly int code;

        public ProviderException(int code, string message) : base(message) { this.code = code; }

        public ProviderException(string message) : base(message) { }

        public ProviderException(Exception inner) : base(inner.Message, inner) { }

        public ProviderException(Exception inner, int code, string message) : base(message, inner) { this.code = code; }

        /// <summary>The error code.</summary>
        public int GetCode() { return code; }

        /// <summary>Message of any exception.</summary>
        public static string GetMessage(Exception e) { return e == null ? "" : e.Message; }

        /// <summary>Code of a ProviderException, else 0.</summary>
        public static int GetCode(Exception e) { ProviderException p = e as ProviderException; return p == null ? 0 : p.code; }
    }

    /// <summary>
    /// Text and byte conversions.
    /// </summary>
    internal static class Codec
    {
        private static readonly Encoding Latin1 = Encoding.GetEncoding("ISO-8859-1");

        /// <summary>Bytes of a text: one byte per character, or UTF-8 when a character is above 255.</summary>
        public static byte[] ToBytes(string text)
        {
            text = text ?? "";
            foreach (char c in text)
            {
                if (c > 255) return Encoding.UTF8.GetBytes(text);
            }
            return Latin1.GetBytes(text);
        }

        /// <summary>Bytes -> string, one character per byte.</summary>
        public static string FromLatin1(byte[] data) { return data == null ? "" : Latin1.GetString(data); }

        /// <summary>Bytes -> string as UTF-8.</summary>
        public static string FromUtf8(byte[] data) { return data == null ? "" : Encoding.UTF8.GetString(data); }

        /// <summary>Decodes bytes with a named charset.</summary>
        public static string Decode(byte[] data, string charset)
        {
            if (data == null) return "";
            Encoding encoding;
            try { encoding = string.IsNullOrEmpty(charset) ? Encoding.UTF8 : Encoding.GetEncoding(charset); }
            catch (ArgumentException) { encoding = Encoding.UTF8; }
            return encoding.GetString(data);
        }

        /// <summary>True when bytes are valid UTF-8.</summary>
        public static bool IsUtf8(byte[] data)
        {
            try { new UTF8Encoding(false, true).GetString(data); return true; }
            catch (DecoderFallbackException) { return false; }
        }

        /// <summary>True when a text holds percent escapes already (a "%XX" sequence).</summary>
        public static bool IsUrlEncoded(string text) { return text != null && Regex.IsMatch(text, "%[0-9A-Fa-f]{2}"); }

        /// <summary>Default User-Agent text.</summary>
        public static string DefaultUserAgent() { return "App.Uploads/1.0"; }

        /// <summary>Base64 of bytes, as bytes.</summary>
        public static byte[] Base64(byte[] data, bool lineBreaks)
        {
            return Latin1.GetBytes(Convert.ToBase64String(data, lineBreaks ? Base64FormattingOptions.InsertLineBreaks : Base64FormattingOptions.None));
        }

        /// <summary>Splits a text by a separator.</summary>
        public static string[] Split(string text, string separator) { return (text ?? "").Split(new[] { separator }, StringSplitOptions.None); }

        /// <summary>Lower-case hex of bytes.</summary>
        public static string ToHex(byte[] data)
        {
            StringBuilder sb = new StringBuilder(data.Length * 2);
            foreach (byte b in data) sb.Append(b.ToString("x2"));
            return sb.ToString();
        }

        /// <summary>Bytes of a hex text; throws FormatException on bad input.</summary>
        public static byte[] FromHex(string hex)
        {
            hex = hex.Trim();
            if (hex.Length % 2 != 0) throw new FormatException("Odd number of hex digits.");
            byte[] result = new byte[hex.Length / 2];
            for (int i = 0; i < result.Length; i++) result[i] = byte.Parse(hex.Substring(2 * i, 2), NumberStyles.HexNumber, CultureInfo.InvariantCulture);
            return result;
        }
    }

    /// <summary>Byte helpers.</summary>
    internal static class ByteUtil
    {
        /// <summary>True when data starts with prefix.</summary>
        public static bool StartsWith(byte[] data, byte[] prefix)
        {
            if (data == null || prefix == null || data.Length < prefix.Length) return false;
            for (int i = 0; i < prefix.Length; i++) if (data[i] != prefix[i]) return false;
            return true;
        }
    }

    /// <summary>Decoding for the public event arguments.</summary>
    internal static class StringDecoder
    {
        /// <summary>Decodes bytes with a named charset.</summary>
        public static string Decode(byte[] data, string charset) { return Codec.Decode(data, charset); }
    }

    /// <summary>Random bytes and hash creation.</summary>
    internal static class RandomSource
    {
        private static readonly RandomNumberGenerator Generator = RandomNumberGenerator.Create();

        /// <summary>Cryptographically random bytes.</summary>
        public static byte[] GetBytes(int count) { byte[] b = new byte[count]; lock (Generator) Generator.GetBytes(b); return b; }

        /// <summary>Creates a hash algorithm by name ("MD5", "SHA1", "SHA256"...).</summary>
        public static HashAlgorithm CreateHash(string name, int option) { return CryptoProviderFactory.CreateHash(name); }
    }

    /// <summary>Platform crypto helpers.</summary>
    internal static class CryptoProviderFactory
    {
        /// <summary>Creates a hash algorithm by name.</summary>
        public static HashAlgorithm CreateHash(string name)
        {
            switch ((name ?? "").Replace("-", "").ToUpperInvariant())
            {
                case "MD5": return MD5.Create();
                case "SHA1": return SHA1.Create();
                case "SHA384": return SHA384.Create();
                case "SHA512": return SHA512.Create();
                default: return SHA256.Create();
            }
        }

        /// <summary>Hashes bytes with a named algorithm.</summary>
        public static byte[] Hash(string name, byte[] data) { using (HashAlgorithm h = CreateHash(name)) return h.ComputeHash(data); }

        /// <summary>HMAC of data with a key ("HMACSHA256", "HMACSHA1"...).</summary>
        public static byte[] Hmac(string name, byte[] key, byte[] data)
        {
            HMAC mac;
            switch ((name ?? "").ToUpperInvariant())
            {
                case "HMACSHA1": mac = new HMACSHA1(key); break;
                case "HMACMD5": mac = new HMACMD5(key); break;
                case "HMACSHA512": mac = new HMACSHA512(key); break;
                default: mac = new HMACSHA256(key); break;
            }
            using (mac) return mac.ComputeHash(data);
        }

        /// <summary>Creates a symmetric algorithm by name ("AES", "tripledes").</summary>
        public static SymmetricAlgorithm CreateSymmetric(string name)
        {
            return string.Equals(name, "AES", StringComparison.OrdinalIgnoreCase) ? (SymmetricAlgorithm)Aes.Create() : TripleDES.Create();
        }

        /// <summary>Sets the cipher mode.</summary>
        public static void SetMode(SymmetricAlgorithm algorithm, CipherMode mode) { algorithm.Mode = mode; }

        /// <summary>Sets the padding.</summary>
        public static void SetPadding(SymmetricAlgorithm algorithm, PaddingMode padding) { algorithm.Padding = padding; }
    }

    /// <summary>
    /// Licence key lookup for design time. No key is installed with this build, so none is found.
    /// </summary>
    internal static class LicenseKeyProvider
    {
        /// <summary>Returns the design-time key of a product, or null with error set when there is none.</summary>
        public static string GetDesignTimeKey(int productId, Type type, ref int error)
        {
            error = 1;
            return null;
        }
    }

    /// <summary>Runtime licence object built from a zero-terminated key (null when none).</summary>
    internal class RuntimeLicense : License
    {
        private readonly string key;

        public RuntimeLicense(byte[] keyBytes)
        {
            if (keyBytes == null) { key = ""; return; }
            string text = Encoding.Default.GetString(keyBytes);
            int end = text.IndexOf('\0');
            key = end >= 0 ? text.Substring(0, end) : text;
        }

        /// <summary>The key text ("" when none).</summary>
        public override string LicenseKey { get { return key; } }

        public override void Dispose() { }
    }

    /// <summary>
    /// Property-grid editor base that shows the licence information of a product.
    /// </summary>
    public abstract class TypeEditorBase : UITypeEditor
    {
        /// <summary>The editor opens a modal dialog.</summary>
        public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context) { return UITypeEditorEditStyle.Modal; }

        /// <summary>Shows the licence state of a product and returns the value unchanged.</summary>
        protected object ShowAboutBox(int productId, ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            int error = 0;
            string key = LicenseKeyProvider.GetDesignTimeKey(productId, context == null || context.Instance == null ? null : context.Instance.GetType(), ref error);
            MessageBox.Show(key == null ? "No licence is installed." : "Licence installed.", "About");
            return value;
        }
    }

    /// <summary>Probe of a local file.</summary>
    internal class FileReader
    {
        private readonly string path;

        public FileReader(string path) { this.path = path; }

        /// <summary>True when the file exists.</summary>
        public bool Exists() { return !string.IsNullOrEmpty(path) && File.Exists(path); }
    }

    /// <summary>Local file handle: exists, create, delete, size, temp file.</summary>
    internal class LocalFileHandle
    {
        private readonly string path;

        public LocalFileHandle(string path) { this.path = path; }

        /// <summary>Creates a new empty temp file in a directory ("" = the system temp folder).</summary>
        public static LocalFileHandle CreateTemp(string directory)
        {
            string dir = string.IsNullOrEmpty(directory) ? Path.GetTempPath() : directory;
            string file = Path.Combine(dir, Path.GetRandomFileName());
            File.WriteAllBytes(file, new byte[0]);
            return new LocalFileHandle(file);
        }

        /// <summary>Full path.</summary>
        public string GetPath() { return path; }

        /// <summary>True when the file exists.</summary>
        public bool Exists() { return File.Exists(path); }

        /// <summary>Creates (or truncates to) an empty file.</summary>
        public void Create() { File.WriteAllBytes(path, new byte[0]); }

        /// <summary>Deletes the file.</summary>
        public void Delete() { if (File.Exists(path)) File.Delete(path); }

        /// <summary>File size in bytes.</summary>
        public long Size() { return new FileInfo(path).Length; }
    }

    /// <summary>Formats a time given in milliseconds since 1970 (UTC).</summary>
    internal class DateConverter
    {
        private DateTime time = new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc);

        /// <summary>Sets the time from milliseconds since 1970.</summary>
        public void SetMillis(long millis) { time = new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc).AddMilliseconds(millis); }

        /// <summary>Formats into output with a pattern ("xxx" = milliseconds).</summary>
        public void Format(TextBuilder output, string pattern)
        {
            output.Assign(time.ToString(JavaDate.ToNetPattern(pattern.Replace("xxx", "SSS")), CultureInfo.InvariantCulture));
        }
    }

    /// <summary>Parses provider time strings and formats them with a pattern.</summary>
    internal class ProviderTime
    {
        private DateTimeOffset time;

        /// <summary>Wraps a time in round-trip ("o") form.</summary>
        public ProviderTime(string normalized)
        {
            DateTimeOffset.TryParse(normalized, CultureInfo.InvariantCulture, DateTimeStyles.None, out time);
        }

        /// <summary>Parses a date against Java-style patterns; returns it in round-trip form ("" when none fits).</summary>
        public static string Normalize(string date, string[] patterns, bool assumeUtc)
        {
            DateTimeStyles styles = assumeUtc ? DateTimeStyles.AssumeUniversal | DateTimeStyles.AdjustToUniversal : DateTimeStyles.None;
            foreach (string pattern in patterns)
            {
                DateTimeOffset parsed;
                if (DateTimeOffset.TryParseExact(date, JavaDate.ToNetPattern(pattern), CultureInfo.InvariantCulture, styles, out parsed)) return parsed.ToString("o");
            }
            DateTimeOffset any;
            return DateTimeOffset.TryParse(date, CultureInfo.InvariantCulture, styles, out any) ? any.ToString("o") : "";
        }

        /// <summary>Offset of the local time zone from UTC in minutes at this time.</summary>
        public int LocalOffsetMinutes() { return (int)TimeZoneInfo.Local.GetUtcOffset(time.UtcDateTime).TotalMinutes; }

        /// <summary>Moves the time to a zone offset given in minutes.</summary>
        public void ShiftTo(int minutes) { time = time.ToOffset(TimeSpan.FromMinutes(minutes)); }

        /// <summary>Formats with a Java-style pattern.</summary>
        public string Format(string pattern) { return time.ToString(JavaDate.ToNetPattern(pattern), CultureInfo.InvariantCulture); }
    }

    /// <summary>Java date pattern letters in .NET form.</summary>
    internal static class JavaDate
    {
        /// <summary>Converts a Java pattern (SSS, E, z, a) into a .NET custom pattern.</summary>
        public static string ToNetPattern(string pattern)
        {
            StringBuilder sb = new StringBuilder();
            for (int i = 0; i < pattern.Length; i++)
            {
                char c = pattern[i];
                if (c == '\'') { int end = pattern.IndexOf('\'', i + 1); if (end < 0) end = pattern.Length - 1; sb.Append(pattern, i, end - i + 1); i = end; continue; }
                int n = 1;
                while (i + n < pattern.Length && pattern[i + n] == c) n++;
                switch (c)
                {
                    case 'S': sb.Append('f', Math.Min(n, 7)); break;
                    case 'E': sb.Append(n >= 4 ? "dddd" : "ddd"); break;
                    case 'z': case 'Z': sb.Append("zzz"); break;
                    case 'a': sb.Append("tt"); break;
                    default: sb.Append(c, n); break;
                }
                i += n - 1;
            }
            return sb.ToString();
        }
    }

    /// <summary>Wildcard matching with "*" and "?".</summary>
    internal class WildcardMatcher
    {
        /// <summary>True when name matches mask ("" or "*" match all).</summary>
        public bool Matches(string name, string mask, bool ignoreCase)
        {
            if (string.IsNullOrEmpty(mask)) return true;
            string regex = "^" + Regex.Escape(mask).Replace("\\*", ".*").Replace("\\?", ".") + "$";
            return Regex.IsMatch(name ?? "", regex, ignoreCase ? RegexOptions.IgnoreCase | RegexOptions.Singleline : RegexOptions.Singleline);
        }
    }

    /// <summary>Request and response charsets.</summary>
    internal class TextCodec
    {
        private Encoding requestEncoding = Encoding.UTF8;
        private Encoding responseEncoding = Encoding.UTF8;

        /// <summary>Sets the request charset.</summary>
        public void SetRequestCharset(string charset) { requestEncoding = Encoding.GetEncoding(charset); }

        /// <summary>Sets the response charset.</summary>
        public void SetResponseCharset(string charset) { responseEncoding = Encoding.GetEncoding(charset); }

        /// <summary>Encodes request text.</summary>
        public byte[] Encode(string text) { return requestEncoding.GetBytes(text ?? ""); }

        /// <summary>Decodes response bytes.</summary>
        public string Decode(byte[] data) { return data == null ? "" : responseEncoding.GetString(data); }

        /// <summary>Decodes a range of response bytes.</summary>
        public string Decode(byte[] data, int offset, int count) { return responseEncoding.GetString(data, offset, count); }
    }

    /// <summary>The byte count of one transfer direction.</summary>
    internal class TransferCounter
    {
        /// <summary>Content length announced by the response (0 = none).</summary>
        internal long contentLength;
    }
}
