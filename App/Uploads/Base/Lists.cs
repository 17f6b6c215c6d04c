using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;

namespace App.Uploads
{
    /// <summary>
    /// Untyped list; the public typed lists wrap it as an <see cref="IList"/>.
    /// </summary>
    internal class EntryList : ArrayList
    {
        /// <summary>Number of items.</summary>
        public int Size() { return base.Count; }
        public new int Count() { return base.Count; }

        /// <summary>Item at an index.</summary>
        public object ItemAt(int index) { return this[index]; }
        public object Get(int index) { return ItemAt(index); }
    }

    /// <summary>
    /// List of strings.
    /// </summary>
    internal class StringList
    {
        private readonly List<string> items = new List<string>();

        /// <summary>Number of strings.</summary>
        public int Size() { return items.Count; }
        public int Count() { return Size(); }

        /// <summary>Adds a string.</summary>
        public void Append(string value) { items.Add(value ?? ""); }
        public void Add(string value) { Append(value); }

        /// <summary>Adds the first n characters of a string.</summary>
        public void AppendPart(string value, int n) { Append(value.Substring(0, Math.Min(n, value.Length))); }

        /// <summary>String at an index.</summary>
        public string ItemAt(int index) { return items[index]; }
        public string Get(int index) { return ItemAt(index); }

        /// <summary>Replaces the string at an index.</summary>
        public void SetAt(int index, string value) { items[index] = value ?? ""; }

        /// <summary>Length of the string at an index.</summary>
        public int LengthAt(int index) { return items[index].Length; }

        /// <summary>The string at an index as an int (0 when not a number).</summary>
        public int IntAt(int index) { int v; return int.TryParse(items[index].Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, out v) ? v : 0; }

        /// <summary>Index of a string, -1 when absent.</summary>
        public int IndexOf(string value) { return items.IndexOf(value); }

        /// <summary>Removes the string at an index.</summary>
        public void RemoveAt(int index) { items.RemoveAt(index); }

        /// <summary>Removes all strings.</summary>
        public void RemoveAll() { items.Clear(); }
    }

    /// <summary>
    /// Growable byte buffer for request and response bodies.
    /// </summary>
    internal class ByteBuffer
    {
        private byte[] data = new byte[0];
        private int length;

        /// <summary>Number of bytes held.</summary>
        public int GetLength() { return length; }
        public int Length() { return GetLength(); }

        /// <summary>Copy of the contents.</summary>
        public byte[] ToArray() { byte[] copy = new byte[length]; Array.Copy(data, copy, length); return copy; }
        public byte[] GetBytes() { return ToArray(); }

        /// <summary>The storage array itself (valid up to the length).</summary>
        public byte[] GetStorage() { return data; }

        /// <summary>Copy of the contents from an offset on.</summary>
        public byte[] CopyFrom(int offset) { byte[] copy = new byte[Math.Max(0, length - offset)]; Array.Copy(data, offset, copy, 0, copy.Length); return copy; }

        /// <summary>Sets the length, growing the storage when needed.</summary>
        public void SetLength(int size) { if (data.Length < size) Array.Resize(ref data, size); length = size; }

        /// <summary>Replaces the contents.</summary>
        public void Set(byte[] value) { Set(value, value == null ? 0 : value.Length); }
        public void SetBytes(byte[] value) { Set(value); }

        /// <summary>Replaces the contents with the first count bytes.</summary>
        public void Set(byte[] value, int count) { SetLength(count); if (count > 0) Array.Copy(value, data, count); }

        /// <summary>Empties the buffer.</summary>
        public void Clear() { length = 0; }
        public void Reset() { Clear(); }
    }

    /// <summary>
    /// Name and value pair: an HTTP header, a query parameter or a form field.
    /// </summary>
    internal class HeaderEntry
    {
        private string name = "";
        private string value = "";

        /// <summary>Name.</summary>
        public string GetName() { return name; }

        /// <summary>Sets the name.</summary>
        public void SetName(string v) { name = v ?? ""; }

        /// <summary>Sets the name to the first n characters of a string.</summary>
        public void SetNameFromPrefix(string line, int n) { SetName(line.Substring(0, n)); }

        /// <summary>Replaces a name prefix.</summary>
        public void ReplaceNamePrefix(string oldPrefix, string newPrefix)
        {
            if (name.StartsWith(oldPrefix, StringComparison.OrdinalIgnoreCase)) name = newPrefix + name.Substring(oldPrefix.Length);
        }

        /// <summary>Value.</summary>
        public string GetValue() { return value; }

        /// <summary>Sets the value.</summary>
        public void SetValue(string v) { value = v ?? ""; }
        public void SetInt(int v) { SetValue(v.ToString(CultureInfo.InvariantCulture)); }
        public void SetLong(long v) { SetValue(v.ToString(CultureInfo.InvariantCulture)); }

        /// <summary>Appends to the value.</summary>
        public void AppendValue(string v) { value += v; }

        /// <summary>Orders entries by name (case-insensitive for headers), then by value.</summary>
        public int CompareTo(HeaderEntry other, bool headerRules)
        {
            int c = headerRules ? string.Compare(name.ToLowerInvariant(), other.name.ToLowerInvariant(), StringComparison.Ordinal)
                : string.Compare(name, other.name, StringComparison.Ordinal);
            return c != 0 ? c : string.Compare(value, other.value, StringComparison.Ordinal);
        }
    }

    /// <summary>
    /// Path of the local file used by a transfer.
    /// </summary>
    internal class LocalFileInfo
    {
        private string path = "";

        /// <summary>Path ("" when none).</summary>
        public string GetPath() { return path; }

        /// <summary>Length of the path (0 = not set).</summary>
        public int GetLength() { return path.Length; }

        /// <summary>Sets the path.</summary>
        public void SetPath(string value) { path = value ?? ""; }

        /// <summary>Clears the path.</summary>
        public void Clear() { path = ""; }

        /// <summary>Copies another file's path.</summary>
        public void CopyFrom(LocalFileInfo other) { path = other == null ? "" : other.path; }

        /// <summary>Appends an extension to the path.</summary>
        public void AddExtension(string extension) { path += extension; }
    }

    /// <summary>
    /// One Config request: "Name", "Name[index]" (a query) or "Name[index]=value" (a set).
    /// </summary>
    internal class ConfigProperty
    {
        private readonly string name;
        private readonly string value;
        private readonly int index = -1;
        private readonly bool query;

        /// <summary>Parses a Config request text.</summary>
        public ConfigProperty(string request)
        {
            request = request ?? "";
            int eq = request.IndexOf('=');
            query = eq < 0;
            name = (query ? request : request.Substring(0, eq)).Trim();
            value = query ? "" : request.Substring(eq + 1);
            int open = name.IndexOf('[');
            if (open >= 0 && name.EndsWith("]"))
            {
                int.TryParse(name.Substring(open + 1, name.Length - open - 2), out index);
                name = name.Substring(0, open);
            }
        }

        /// <summary>True for a query, false for a set.</summary>
        public bool IsQuery() { return query; }
        public bool IsGet() { return IsQuery(); }
        public bool IsRead() { return IsQuery(); }

        /// <summary>True when the name equals the given name, ignoring case.</summary>
        public bool IsNamed(string other) { return string.Equals(name, other, StringComparison.OrdinalIgnoreCase); }
        public bool Is(string other) { return IsNamed(other); }
        public bool NameIs(string other) { return IsNamed(other); }

        /// <summary>The name.</summary>
        public string GetName() { return name; }

        /// <summary>The index of "Name[index]" (-1 when none).</summary>
        public int GetIndex() { return index; }

        /// <summary>The value.</summary>
        public string GetValue() { return value; }
        public string GetString() { return GetValue(); }
        public string GetRawValue() { return GetValue(); }

        /// <summary>The value as a bool ("True", "1").</summary>
        public bool GetBoolValue() { string v = value.Trim(); return v == "1" || string.Equals(v, "true", StringComparison.OrdinalIgnoreCase); }
        public bool GetBool() { return GetBoolValue(); }

        /// <summary>The value as an int.</summary>
        public int GetIntValue() { int v; return int.TryParse(value.Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, out v) ? v : 0; }
        public int GetInt() { return GetIntValue(); }

        /// <summary>The value as a long.</summary>
        public long GetLongValue() { long v; return long.TryParse(value.Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, out v) ? v : 0; }
        public long GetLong() { return GetLongValue(); }
    }

    /// <summary>
    /// Splits a text by a separator and steps through the parts.
    /// </summary>
    internal class LineReader
    {
        private string[] parts = new string[0];
        private int position = -1;
        private bool skipEmpty;

        public LineReader() { }

        /// <summary>Loads text; keepEmpty false skips empty parts.</summary>
        public LineReader(string text, string separator, bool keepEmpty)
        {
            SetSkipEmpty(!keepEmpty);
            Load(text, separator);
        }

        /// <summary>Loads a text split by a separator.</summary>
        public void Load(string text, string separator)
        {
            parts = (text ?? "").Split(new[] { separator }, StringSplitOptions.None);
            position = -1;
        }

        /// <summary>Sets whether empty parts are skipped.</summary>
        public void SetSkipEmpty(bool value) { skipEmpty = value; }

        /// <summary>Moves to the next part; false at the end.</summary>
        public bool MoveNext()
        {
            do position++; while (skipEmpty && position < parts.Length && parts[position].Length == 0);
            return position < parts.Length;
        }

        /// <summary>The current part.</summary>
        public string Current() { return position >= 0 && position < parts.Length ? parts[position] : ""; }
    }

    /// <summary>Child of an XML node as listed by <see cref="XPathCursor.GetChildren"/>.</summary>
    internal class NodeItem
    {
        private readonly string name;
        private readonly string text;

        public NodeItem(string name, string text) { this.name = name; this.text = text; }

        /// <summary>Node name.</summary>
        public string GetName() { return name; }

        /// <summary>Node text.</summary>
        public string GetText() { return text; }
    }

    /// <summary>A response header (read as a KeyValueItem by the storage clients).</summary>
    internal class NamedValue : KeyValueItem
    {
        public NamedValue(string name, string value) { SetKey(name); SetValue(value); }

        /// <summary>True when the name matches, ignoring case.</summary>
        public bool IsNamed(string other) { return string.Equals(GetKey(), other, StringComparison.OrdinalIgnoreCase); }
    }

    /// <summary>A byte range used as a request body.</summary>
    internal class BodyRange
    {
        internal readonly byte[] Data;
        internal readonly int Offset;
        internal readonly int Count;

        public BodyRange(byte[] data, int offset, int count) { Data = data; Offset = offset; Count = count; }
    }

    /// <summary>Wraps a native item in its public type.</summary>
    internal delegate object ItemWrapper(object o);

    /// <summary>Enumerator that wraps each item of an inner enumerator.</summary>
    internal class NativeEnumerator : IEnumerator
    {
        private readonly IEnumerator inner;
        private readonly ItemWrapper wrap;

        public NativeEnumerator(IEnumerator inner, ItemWrapper wrap) { this.inner = inner; this.wrap = wrap; }

        public object Current { get { return wrap(inner.Current); } }
        public bool MoveNext() { return inner.MoveNext(); }
        public void Reset() { inner.Reset(); }
    }

    /// <summary>Empty holder node.</summary>
    internal class Node
    {
    }

    /// <summary>Empty holder slot.</summary>
    internal class Slot
    {
    }
}
