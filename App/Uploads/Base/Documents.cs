using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;
using System.Xml;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace App.Uploads
{
    /// <summary>
    /// A parsed XML or JSON document with a current node, addressed by paths such as
    /// "/a/b/[2]/c" ([n] = n-th child, 1-based) or "/a/b[2]/c" (n-th child named b).
    /// JSON documents have the root element "json".
    /// </summary>
    internal class PathDocument
    {
        /// <summary>One element: name, text, attributes, children.</summary>
        internal sealed class Element
        {
            internal string Name = "";
            internal string Text = "";
            internal string Raw = "";
            internal bool IsNull;
            internal Element Parent;
            internal readonly List<Element> Children = new List<Element>();
            internal readonly Dictionary<string, string> Attributes = new Dictionary<string, string>();

            internal Element Add(string name)
            {
                Element child = new Element { Name = name, Parent = this };
                Children.Add(child);
                return child;
            }
        }

        private Element document = new Element();
        private Element current;

        /// <summary>Empties the document.</summary>
        public void Clear() { document = new Element(); current = null; }

        /// <summary>Parses XML text.</summary>
        public void LoadXml(string text)
        {
            Clear();
            XmlDocument xml = new XmlDocument();
            xml.LoadXml(text);
            AddXml(document, xml.DocumentElement);
            current = document.Children.Count > 0 ? document.Children[0] : null;
        }

        private static void AddXml(Element parent, XmlElement node)
        {
            Element e = parent.Add(node.LocalName);
            foreach (XmlAttribute a in node.Attributes) e.Attributes[a.LocalName] = a.Value;
            e.Text = node.InnerText;
            e.Raw = node.OuterXml;
            foreach (XmlNode child in node.ChildNodes)
            {
                if (child is XmlElement) AddXml(e, (XmlElement)child);
            }
        }

        /// <summary>Parses JSON text under the root element "json".</summary>
        public void LoadJson(string text)
        {
            Clear();
            JToken token;
            using (JsonTextReader reader = new JsonTextReader(new StringReader(text)) { DateParseHandling = DateParseHandling.None, FloatParseHandling = FloatParseHandling.Decimal })
                token = JToken.ReadFrom(reader);
            AddJson(document, "json", token);
            current = document.Children[0];
        }

        private static void AddJson(Element parent, string name, JToken token)
        {
            Element e = parent.Add(name);
            e.Raw = token.ToString(Newtonsoft.Json.Formatting.None);
            switch (token.Type)
            {
                case JTokenType.Object:
                    foreach (JProperty p in ((JObject)token).Properties()) AddJson(e, p.Name, p.Value);
                    e.Text = e.Raw;
                    break;
                case JTokenType.Array:
                    foreach (JToken item in (JArray)token) AddJson(e, name, item);
                    e.Text = e.Raw;
                    break;
                case JTokenType.Null:
                    e.IsNull = true;
                    e.Text = "null";
                    break;
                case JTokenType.Boolean:
                    e.Text = (bool)token ? "true" : "false";
                    break;
                default:
                    e.Text = Convert.ToString(((JValue)token).Value, CultureInfo.InvariantCulture);
                    break;
            }
        }

        private Element Find(string path)
        {
            Element node = path.StartsWith("/") || current == null ? document : current;
            foreach (string raw in path.Split('/'))
            {
                if (raw.Length == 0 || raw == ".") continue;
                if (raw == "..") { node = node.Parent ?? node; continue; }
                string name = raw;
                int index = 1;
                int open = raw.IndexOf('[');
                if (open >= 0 && raw.EndsWith("]"))
                {
                    string spec = raw.Substring(open + 1, raw.Length - open - 2);
                    name = raw.Substring(0, open);
                    index = spec == "last()" || spec == "last" ? -1 : int.Parse(spec, CultureInfo.InvariantCulture);
                }
                List<Element> matches = name.Length == 0 || name == "*" ? node.Children : node.Children.FindAll(c => c.Name == name || LocalName(c.Name) == name);
                if (index == -1) index = matches.Count;
                if (index < 1 || index > matches.Count) return null;
                node = matches[index - 1];
            }
            return node == document ? null : node;
        }

        private static string LocalName(string name) { int colon = name.IndexOf(':'); return colon >= 0 ? name.Substring(colon + 1) : name; }

        /// <summary>Moves to a path; false (and no move) when it does not exist.</summary>
        public bool TryMove(string path)
        {
            Element node = Find(path);
            if (node == null) return false;
            current = node;
            return true;
        }

        /// <summary>Moves to a path; throws when it does not exist.</summary>
        public void Move(string path)
        {
            if (!TryMove(path)) throw new ProviderException(202, "XPath not found: " + path);
        }

        /// <summary>True when a path exists.</summary>
        public bool Exists(string path) { return Find(path) != null; }

        private Element Current { get { if (current == null) throw new ProviderException(202, "No document loaded."); return current; } }

        /// <summary>Name of the current element.</summary>
        public string Name { get { return Current.Name; } }

        /// <summary>Text of the current element.</summary>
        public string Text { get { return Current.Text; } }

        /// <summary>Markup (XML or JSON) of the current element.</summary>
        public string Raw { get { return Current.Raw; } }

        /// <summary>True when the current element is a JSON null.</summary>
        public bool IsNull { get { return Current.IsNull; } }

        /// <summary>Children of the current element.</summary>
        public List<Element> Children { get { return Current.Children; } }

        /// <summary>Value of an attribute of the current element ("" when absent).</summary>
        public string Attribute(string name) { string v; return Current.Attributes.TryGetValue(name, out v) ? v : ""; }

        /// <summary>Path of the current element ("/a/b[2]").</summary>
        public string Path { get { return PathOf(Current); } }

        /// <summary>Path of the parent of the current element.</summary>
        public string ParentPath { get { return Current.Parent == null || Current.Parent == document ? "/" : PathOf(Current.Parent); } }

        private string PathOf(Element e)
        {
            StringBuilder path = new StringBuilder();
            for (; e != null && e != document; e = e.Parent)
            {
                int index = e.Parent.Children.FindAll(c => c.Name == e.Name).IndexOf(e) + 1;
                path.Insert(0, "/" + e.Name + "[" + index + "]");
            }
            return path.ToString();
        }
    }

    /// <summary>
    /// XML reader (Navigator) and builder (SetupNavigator) of the XML clients.
    /// </summary>
    internal class XPathCursor
    {
        private readonly PathDocument doc = new PathDocument();
        private string input = "";
        private StringBuilder output = new StringBuilder();
        private XmlWriter writer;

        public XPathCursor(object config, object owner) { }

        /// <summary>Clears input, document and output.</summary>
        public void Reset() { doc.Clear(); input = ""; output = new StringBuilder(); writer = null; }

        /// <summary>Accepts an option flag (kept for the callers; no effect).</summary>
        public void SetOption(bool value) { }

        /// <summary>Accepts a "Name=Value" option (no effect).</summary>
        public void Configure(string option) { }

        /// <summary>Sets the XML text to parse.</summary>
        public void SetInput(string text) { input = text ?? ""; }

        /// <summary>Parses the input.</summary>
        public void Parse()
        {
            try { doc.LoadXml(input); }
            catch (XmlException e) { throw new ProviderException(e, 202, "Invalid XML: " + e.Message); }
        }

        /// <summary>Moves to a path (throws when missing).</summary>
        public void SetXPath(string path) { doc.Move(path); }

        /// <summary>Moves to a path; false when missing.</summary>
        public bool TrySelect(string path) { return doc.TryMove(path); }

        /// <summary>Current path.</summary>
        public string GetXPath() { return doc.Path; }

        /// <summary>Parent path.</summary>
        public string GetParentPath() { return doc.ParentPath; }

        /// <summary>Name of the current element.</summary>
        public string GetName() { return doc.Name; }

        /// <summary>Text of the current element.</summary>
        public string GetText() { return doc.Text; }

        /// <summary>XML of the current element.</summary>
        public string GetSubTree() { return doc.Raw; }

        /// <summary>Number of children of the current element.</summary>
        public int GetChildCount() { return doc.Children.Count; }

        /// <summary>Attribute of the current element.</summary>
        public string GetAttribute(string name) { return doc.Attribute(name); }

        /// <summary>Children of the current element (NodeItem).</summary>
        public EntryList GetChildren()
        {
            EntryList list = new EntryList();
            foreach (PathDocument.Element child in doc.Children) list.Add(new NodeItem(child.Name, child.Text));
            return list;
        }

        private XmlWriter Writer
        {
            get
            {
                if (writer == null) writer = XmlWriter.Create(output, new XmlWriterSettings { OmitXmlDeclaration = false, Encoding = Encoding.UTF8 });
                return writer;
            }
        }

        /// <summary>Builder: opens an element.</summary>
        public void StartElement(string name, string ns) { if (string.IsNullOrEmpty(ns)) Writer.WriteStartElement(name); else Writer.WriteStartElement(name, ns); }

        /// <summary>Builder: closes the open element.</summary>
        public void EndElement() { Writer.WriteEndElement(); }

        /// <summary>Builder: writes an element with text.</summary>
        public void WriteElement(string name, string ns, string value) { StartElement(name, ns); Writer.WriteString(value ?? ""); EndElement(); }

        /// <summary>Builder: closes all elements.</summary>
        public void Finish() { Writer.WriteEndDocument(); Writer.Flush(); }

        /// <summary>Builder: the XML text.</summary>
        public string GetOutput()
        {
            if (writer != null) writer.Flush();
            string text = output.ToString();
            int declEnd = text.StartsWith("<?xml") ? text.IndexOf("?>") + 2 : 0;
            return "<?xml version=\"1.0\" encoding=\"UTF-8\"?>" + text.Substring(declEnd);
        }
    }

    /// <summary>XML path reader (Glacier errors).</summary>
    internal class XmlPathReader
    {
        private readonly PathDocument doc = new PathDocument();

        public XmlPathReader(object config, object owner) { }

        /// <summary>Clears the document.</summary>
        public void Reset() { doc.Clear(); }

        /// <summary>Option flag (no effect).</summary>
        public void SetOption(bool value) { }

        /// <summary>Parses XML text.</summary>
        public void Parse(string text)
        {
            try { doc.LoadXml(text); }
            catch (XmlException e) { throw new ProviderException(e, 202, "Invalid XML: " + e.Message); }
        }

        /// <summary>True when a path exists.</summary>
        public bool Exists(string path) { return doc.Exists(path); }

        /// <summary>Moves to a path.</summary>
        public void SetXPath(string path) { doc.Move(path); }

        /// <summary>Text at the current path.</summary>
        public string GetText() { return doc.Text; }

        /// <summary>Number of children at the current path.</summary>
        public int GetChildCount() { return doc.Children.Count; }
    }

    /// <summary>JSON path reader.</summary>
    internal class JsonPathReader
    {
        private readonly PathDocument doc = new PathDocument();

        public JsonPathReader(object config, object owner) { }

        /// <summary>Clears the document.</summary>
        public void Reset() { doc.Clear(); }

        /// <summary>Option flag (no effect).</summary>
        public void SetOption(bool value) { }

        /// <summary>Option value (no effect).</summary>
        public void SetOption(int value) { }

        /// <summary>Parses JSON text.</summary>
        public void Parse(string text)
        {
            try { doc.LoadJson(text); }
            catch (JsonException e) { throw new ProviderException(e, 202, "Invalid JSON: " + e.Message); }
        }

        /// <summary>Moves to a path.</summary>
        public void SetXPath(string path) { doc.Move(path); }

        /// <summary>Value at the current path.</summary>
        public string GetValue() { return doc.Text; }

        /// <summary>True when a path exists.</summary>
        public bool Exists(string path) { return doc.Exists(path); }

        /// <summary>Number of children at the current path.</summary>
        public int GetChildCount() { return doc.Children.Count; }
    }

    /// <summary>JSON reader for error bodies.</summary>
    internal class JsonDoc
    {
        private readonly PathDocument doc;
        private string input = "";

        /// <summary>A reader over the given document (the clients read error bodies through both).</summary>
        public JsonDoc(PathDocument document) { doc = document; }

        /// <summary>Sets the JSON text.</summary>
        public void SetInput(string text) { input = text ?? ""; }

        /// <summary>Parses the input.</summary>
        public void Parse()
        {
            try { doc.LoadJson(input); }
            catch (JsonException e) { throw new ProviderException(e, 202, "Invalid JSON: " + e.Message); }
        }

        /// <summary>Moves to a path (stays put when missing).</summary>
        public void SelectPath(string path) { doc.TryMove(path); }
        public void SetXPath(string path) { SelectPath(path); }

        /// <summary>Value at the current path.</summary>
        public string GetValue() { return doc.Text; }
        public string GetText() { return GetValue(); }

        /// <summary>Clears the document.</summary>
        public void Reset() { doc.Clear(); input = ""; }
    }

    /// <summary>JSON writer for request bodies.</summary>
    internal class JsonOut
    {
        private StringWriter text = new StringWriter(CultureInfo.InvariantCulture);
        private JsonTextWriter writer;

        public JsonOut() { Reset(); }

        /// <summary>Starts a new document.</summary>
        public void Reset() { text = new StringWriter(CultureInfo.InvariantCulture); writer = new JsonTextWriter(text); }

        /// <summary>Opens an object.</summary>
        public void BeginObject() { writer.WriteStartObject(); }
        public void StartObject() { BeginObject(); }

        /// <summary>Closes an object.</summary>
        public void EndObject() { writer.WriteEndObject(); }

        /// <summary>Opens an array.</summary>
        public void BeginArray() { writer.WriteStartArray(); }

        /// <summary>Closes an array.</summary>
        public void EndArray() { writer.WriteEndArray(); }

        /// <summary>Writes a property name.</summary>
        public void WritePropertyName(string name) { writer.WritePropertyName(name); }
        public void WriteName(string name) { WritePropertyName(name); }

        /// <summary>Writes a value with a type code: 2 string, 3 number, otherwise raw (true, false, null, JSON).</summary>
        public void WriteValue(string value, int kind)
        {
            if (kind == 2) writer.WriteValue(value ?? "");
            else writer.WriteRawValue(string.IsNullOrEmpty(value) ? (kind == 3 ? "0" : "null") : value);
        }

        /// <summary>Writes a property with a type code.</summary>
        public void WriteProperty(string name, string value, int kind) { WritePropertyName(name); WriteValue(value, kind); }

        /// <summary>The JSON text.</summary>
        public string GetJson() { writer.Flush(); return text.ToString(); }
    }
}
