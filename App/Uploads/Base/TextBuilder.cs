using System;
using System.Globalization;
using System.Text;

namespace App.Uploads
{
    /// <summary>
    /// Mutable text buffer. Characters 0-255 stand for bytes, so binary data survives a round trip
    /// through <see cref="SetBytes"/> and <see cref="ToBytes"/>.
    /// </summary>
    internal class TextBuilder
    {
        private readonly StringBuilder text = new StringBuilder();

        /// <summary>Current text.</summary>
        public string GetString() { return text.ToString(); }
        public string Value() { return GetString(); }
        public string RawValue() { return GetString(); }

        /// <summary>Length in characters.</summary>
        public int Length() { return text.Length; }

        /// <summary>Replaces the text.</summary>
        public void Assign(string value) { text.Clear(); if (value != null) text.Append(value); }
        public void Set(string value) { Assign(value); }
        public void AssignText(string value) { Assign(value); }

        /// <summary>Empties the buffer.</summary>
        public void Clear() { text.Clear(); }

        /// <summary>Appends text.</summary>
        public void Append(string value) { if (value != null) text.Append(value); }

        /// <summary>Appends a character.</summary>
        public void AppendChar(char c) { text.Append(c); }

        /// <summary>Appends an int in decimal.</summary>
        public void AppendInt(int value) { text.Append(value.ToString(CultureInfo.InvariantCulture)); }

        /// <summary>Appends a long in decimal.</summary>
        public void AppendLong(long value) { text.Append(value.ToString(CultureInfo.InvariantCulture)); }
        public void AppendNumber(long value) { AppendLong(value); }

        /// <summary>Replaces the text with the decimal form of a long.</summary>
        public void SetLong(long value) { Assign(value.ToString(CultureInfo.InvariantCulture)); }

        /// <summary>Appends the first n characters of a string.</summary>
        public void AppendPart(string value, int n) { text.Append(value, 0, Math.Min(n, value.Length)); }

        /// <summary>Replaces the text with the first n characters of a string.</summary>
        public void AssignPart(string value, int n) { text.Clear(); AppendPart(value, n); }

        /// <summary>Appends bytes, one character per byte.</summary>
        public void AppendBytes(byte[] data) { if (data != null) AppendBytes(data, data.Length); }

        /// <summary>Appends the first length bytes, one character per byte.</summary>
        public void AppendBytes(byte[] data, int length) { for (int i = 0; i < length; i++) text.Append((char)data[i]); }

        /// <summary>Replaces the text with bytes, one character per byte.</summary>
        public void SetBytes(byte[] data) { text.Clear(); AppendBytes(data); }

        /// <summary>Replaces the text with the first length bytes.</summary>
        public void SetBytes(byte[] data, int length) { text.Clear(); AppendBytes(data, length); }

        /// <summary>Replaces the text with UTF-8 decoded bytes.</summary>
        public void SetUtf8(byte[] data) { Assign(Encoding.UTF8.GetString(data)); }

        /// <summary>The text as bytes: one byte per character, or UTF-8 when a character is above 255.</summary>
        public byte[] ToBytes() { return Codec.ToBytes(GetString()); }

        /// <summary>Replaces the text with the lower-case hex form of bytes.</summary>
        public void SetHex(byte[] data) { Assign(Codec.ToHex(data)); }

        /// <summary>Replaces the text with the base64 form of the first n characters of a string.</summary>
        public void SetBase64(string value, int n) { Assign(Convert.ToBase64String(Codec.ToBytes(value.Substring(0, n)))); }

        /// <summary>Decodes the base64 text in place.</summary>
        public void DecodeBase64() { SetBytes(Convert.FromBase64String(GetString())); }

        /// <summary>Appends formatted text (printf style: %s, %d, %lld).</summary>
        public void AppendFormat(string format, params object[] args) { Append(Printf(format, args)); }

        /// <summary>Replaces the text with formatted text (printf style).</summary>
        public void SetFormat(string format, params object[] args) { Assign(Printf(format, args)); }
        public void Format(string format, object[] args) { SetFormat(format, args); }

        /// <summary>Appends URL-encoded text (RFC 3986 unreserved characters stay).</summary>
        public void AppendEncoded(string value) { AppendEncoded(value, null, ""); }

        /// <summary>Appends URL-encoded text; a character c with unreserved[c - 32] or in extraSafe stays as is.</summary>
        public void AppendEncoded(string value, bool[] unreserved, string extraSafe)
        {
            foreach (byte b in Encoding.UTF8.GetBytes(value ?? ""))
            {
                bool keep = unreserved != null ? b >= 32 && b - 32 < unreserved.Length && unreserved[b - 32]
                    : (b >= 'A' && b <= 'Z') || (b >= 'a' && b <= 'z') || (b >= '0' && b <= '9') || b == '-' || b == '_' || b == '.' || b == '~';
                if (keep || (extraSafe != null && extraSafe.IndexOf((char)b) >= 0)) text.Append((char)b);
                else text.Append('%').Append(b.ToString("X2"));
            }
        }

        /// <summary>URL-decodes the text in place ("+" stays).</summary>
        public void UrlDecode() { Assign(Uri.UnescapeDataString(GetString())); }
        public void Decode() { UrlDecode(); }

        /// <summary>Copies another buffer.</summary>
        public void CopyFrom(TextBuilder other) { Assign(other.GetString()); }

        /// <summary>Trims white space at both ends.</summary>
        public void Trim() { Assign(GetString().Trim()); }
        public void Normalize() { Trim(); }
        public void NormalizeUrl() { Trim(); }

        /// <summary>Lower-cases the text (container names are lower case).</summary>
        public void ToLower() { Assign(GetString().ToLowerInvariant()); }
        public void NormalizeName() { ToLower(); }

        /// <summary>Strips a character from both ends.</summary>
        public void TrimChar(char c) { Assign(GetString().Trim(c)); }

        /// <summary>Strips a character from the end.</summary>
        public void TrimEnd(char c) { Assign(GetString().TrimEnd(c)); }

        /// <summary>Removes the first n characters.</summary>
        public void RemoveStart(int n) { text.Remove(0, Math.Min(n, text.Length)); }
        public void SkipStart(int n) { RemoveStart(n); }

        /// <summary>Keeps count characters from start.</summary>
        public void KeepRange(int start, int count) { Assign(GetString().Substring(start, Math.Min(count, text.Length - start))); }
        public void Keep(int start, int count) { KeepRange(start, count); }

        /// <summary>Text from index to the end.</summary>
        public string SubstringFrom(int index) { return GetString().Substring(index); }

        /// <summary>Character at an index.</summary>
        public char CharAt(int index) { return text[index]; }

        /// <summary>Sets the character at an index.</summary>
        public void SetCharAt(int index, char c) { text[index] = c; }

        /// <summary>Replaces all occurrences.</summary>
        public void Replace(string oldValue, string newValue) { text.Replace(oldValue, newValue ?? ""); }

        /// <summary>Index of a character, -1 when absent.</summary>
        public int IndexOf(char c) { return GetString().IndexOf(c); }

        /// <summary>Index of a string, -1 when absent.</summary>
        public int IndexOf(string s) { return GetString().IndexOf(s, StringComparison.Ordinal); }

        /// <summary>Index of a string ignoring case.</summary>
        public int IndexOfIgnoreCase(string s) { return GetString().IndexOf(s, StringComparison.OrdinalIgnoreCase); }

        /// <summary>Last index of a string.</summary>
        public int LastIndexOf(string s) { return GetString().LastIndexOf(s, StringComparison.Ordinal); }

        /// <summary>Last index of a character.</summary>
        public int LastIndexOf(char c) { return GetString().LastIndexOf(c); }

        /// <summary>True when the text starts with s.</summary>
        public bool StartsWith(string s) { return GetString().StartsWith(s, StringComparison.Ordinal); }

        /// <summary>True when the text ends with s.</summary>
        public bool EndsWith(string s) { return GetString().EndsWith(s, StringComparison.Ordinal); }

        /// <summary>True when the text contains s.</summary>
        public bool Contains(string s) { return IndexOf(s) >= 0; }

        /// <summary>True when the text equals s.</summary>
        public bool EqualsText(string s) { return string.Equals(GetString(), s ?? "", StringComparison.Ordinal); }
        public bool Matches(string s) { return EqualsText(s); }

        /// <summary>True when the text equals s, ignoring case.</summary>
        public bool EqualsIgnoreCase(string s) { return string.Equals(GetString(), s ?? "", StringComparison.OrdinalIgnoreCase); }
        public bool MatchesIgnoreCase(string s) { return EqualsIgnoreCase(s); }

        /// <summary>The text as a long (0 when not a number).</summary>
        public long ParseLong() { long v; return long.TryParse(GetString().Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, out v) ? v : 0; }

        /// <summary>The text as an int (0 when not a number).</summary>
        public int ParseInt() { return (int)ParseLong(); }

        public override string ToString() { return GetString(); }

        /// <summary>printf-style formatting of %s, %d, %lld and %%.</summary>
        internal static string Printf(string format, object[] args)
        {
            StringBuilder result = new StringBuilder();
            int next = 0;
            for (int i = 0; i < format.Length; i++)
            {
                char c = format[i];
                if (c != '%' || i + 1 >= format.Length) { result.Append(c); continue; }
                if (format[i + 1] == '%') { result.Append('%'); i++; continue; }
                int j = i + 1;
                while (j < format.Length && format[j] == 'l') j++;
                if (j < format.Length && (format[j] == 's' || format[j] == 'd'))
                {
                    object arg = args != null && next < args.Length ? args[next++] : null;
                    result.Append(Convert.ToString(arg, CultureInfo.InvariantCulture));
                    i = j;
                }
                else result.Append(c);
            }
            return result.ToString();
        }
    }
}
