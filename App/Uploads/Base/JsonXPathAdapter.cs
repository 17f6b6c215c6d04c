using System;
using Newtonsoft.Json;

namespace App.Uploads
{
    /// <summary>
    /// JSON layer of the JSON clients: reads responses into a path navigator ("/json/a/[n]/b")
    /// and builds request bodies with a JSON writer.
    /// </summary>
    internal abstract class JsonXPathAdapter : PathParser
    {
        private readonly PathDocument document = new PathDocument();
        private readonly TextBuilder scratch = new TextBuilder();
        private int requestMode;

        /// <summary>JSON reader for error bodies, over the same document as the navigator.</summary>
        protected internal JsonDoc jsonWriter;

        /// <summary>JSON writer for request bodies.</summary>
        protected internal JsonOut resultWriter = new JsonOut();

        /// <summary>Uploads go through upload sessions in fragments (config UseResumableUpload).</summary>
        protected internal bool resumableUpload;

        public JsonXPathAdapter(object owner, object context) : base(owner, context) { jsonWriter = new JsonDoc(document); }

        /// <summary>Same flag as <see cref="resumableUpload"/>.</summary>
        protected internal bool useResumableUpload { get { return resumableUpload; } set { resumableUpload = value; } }

        /// <summary>Request mode kept for the session clients (1 whole requests, 0 fragments).</summary>
        public int GetRequestMode() { return requestMode; }

        /// <summary>Sets the request mode.</summary>
        public void SetRequestMode(int value) { requestMode = value; }

        /// <summary>Ends the progress scope opened for a known content length.</summary>
        public void ClearContentLength() { EndProgressScope(); }

        public override void ResetTransfer()
        {
            base.ResetTransfer();
            document.Clear();
            jsonWriter.Reset();
            resultWriter.Reset();
            resumableUpload = false;
        }

        protected internal override string GetAttributeValue(ConfigProperty property)
        {
            if (property.IsNamed("UseResumableUpload"))
            {
                if (property.IsQuery()) return resumableUpload ? "True" : "False";
                resumableUpload = property.GetBoolValue();
                return "";
            }
            if (property.IsNamed("XPath"))
            {
                if (property.IsQuery()) return GetPath();
                SetPath(property.GetValue());
                return "";
            }
            if (property.IsNamed("XText")) return property.IsQuery() ? GetText() : "";
            if (property.IsNamed("XChildCount")) return property.IsQuery() ? "" + GetChildCount() : "";
            return base.GetAttributeValue(property);
        }

        /// <summary>Loads a response body into the navigator.</summary>
        protected internal override void WriteResponseLog(TextBuilder response)
        {
            document.Clear();
            if (response.Length() == 0) return;
            try
            {
                document.LoadJson(response.GetString());
            }
            catch (JsonException e)
            {
                throw new ProviderException(e, 202, "Invalid JSON response: " + e.Message);
            }
        }
        protected internal void WriteContent(TextBuilder response) { WriteResponseLog(response); }

        /// <summary>True when the response Content-Type is JSON.</summary>
        public bool IsJson()
        {
            scratch.Assign(GetResponseContentType());
            scratch.ToLower();
            return scratch.Contains("json");
        }

        /// <summary>Moves to a path (throws when missing).</summary>
        public void SetPath(string path) { document.Move(path); }

        /// <summary>Text at the current path.</summary>
        public string GetText() { return document.Text; }

        /// <summary>Name of the current node.</summary>
        public string GetName() { return document.Name; }

        /// <summary>Current path.</summary>
        public string GetPath() { return document.Path; }

        /// <summary>JSON text of the current node.</summary>
        public string GetSubTree() { return document.Raw; }

        /// <summary>Child nodes of the current node (NodeItem).</summary>
        public EntryList GetNodes()
        {
            EntryList list = new EntryList();
            foreach (PathDocument.Element e in document.Children) list.Add(new NodeItem(e.Name, e.Text));
            return list;
        }

        /// <summary>Number of children at the current path.</summary>
        public int GetChildCount() { return document.Children.Count; }

        /// <summary>Moves to a path; true when it exists.</summary>
        public bool IsDefined(string path) { return document.TryMove(path); }

        /// <summary>Moves to path + suffix; true when it exists.</summary>
        public bool IsDefinedPair(string path, string suffix) { return IsDefined(path + suffix); }

        /// <summary>Reads the value at a path and moves back; false when missing.</summary>
        public bool TryGetValue(string path, TextBuilder result) { return TryGetValueAt(path, false, result); }

        /// <summary>Reads the value at a path and moves back; a JSON null counts as missing when nullIsMissing.</summary>
        public bool TryGetValueAt(string path, bool nullIsMissing, TextBuilder result)
        {
            string saved = document.Path;
            if (!document.TryMove(path)) return false;
            bool found = !(nullIsMissing && document.IsNull);
            result.Assign(found ? document.Text : "");
            if (saved.Length > 0) document.TryMove(saved);
            return found;
        }

        /// <summary>Current text as a long.</summary>
        public long GetLongValue() { scratch.Assign(GetText()); return scratch.ParseLong(); }

        /// <summary>Current text as an int.</summary>
        public int GetIntValue() { scratch.Assign(GetText()); return scratch.ParseInt(); }

        /// <summary>True when the current text is "true".</summary>
        public bool IsTrueLiteral() { return CompareStrings(GetText(), "true") == 0; }

        /// <summary>True when the current value is a JSON null.</summary>
        public bool IsNullLiteral() { return document.IsNull; }

        /// <summary>Moves to path/[i].</summary>
        public void WriteIndexed(string path, int index) { WriteIndexedPath(path, index, ""); }

        /// <summary>Moves to path/[i]suffix.</summary>
        public void WriteIndexedPath(string path, int index, string suffix) { SetPath(path + "/[" + index + "]" + suffix); }

        /// <summary>Copies the items of the array at the current path.</summary>
        public void CopyItemsTo(StringList items)
        {
            foreach (PathDocument.Element e in document.Children) items.Append(e.Text);
        }

        /// <summary>Resets the reader of error bodies.</summary>
        public void SetupJsonWriter() { jsonWriter.Reset(); }

        /// <summary>Starts a new request body.</summary>
        public void SetupWriter() { resultWriter.Reset(); }

        /// <summary>Writes a string property.</summary>
        public void WriteAttribute(string name, string value) { resultWriter.WriteProperty(name, value, 2); }

        /// <summary>Writes a bool property.</summary>
        public void WriteBool(string name, bool value) { resultWriter.WriteProperty(name, value ? "true" : "false", 4); }

        /// <summary>Writes an int property.</summary>
        public void WriteInt(string name, int value) { resultWriter.WriteProperty(name, "" + value, 3); }

        /// <summary>Writes a long property.</summary>
        public void WriteLong(string name, long value) { resultWriter.WriteProperty(name, "" + value, 3); }

        /// <summary>Writes a property with a type code.</summary>
        public void WriteValue(string name, string value, int kind) { resultWriter.WriteProperty(name, value, kind); }

        /// <summary>Writes an array property.</summary>
        public void WriteNamedArray(string name, StringList items, int kind)
        {
            resultWriter.WritePropertyName(name);
            WriteArrayItems(name, items, kind);
        }

        /// <summary>Writes an array of items.</summary>
        public void WriteArrayItems(string name, StringList items, int kind)
        {
            resultWriter.BeginArray();
            for (int i = 0; i < items.Size(); i++) resultWriter.WriteValue(items.ItemAt(i), kind);
            resultWriter.EndArray();
        }
    }
}
