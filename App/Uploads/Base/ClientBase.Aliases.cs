using System;

namespace App.Uploads
{
    /// <summary>
    /// The names under which the XML clients call ClientBase's members. Each is a one-line alias
    /// of the member that holds the code.
    /// </summary>
    internal abstract partial class ClientBase
    {
        private int blockCounter;

        /// <summary>Default enabled state of new items, set by the subclasses.</summary>
        protected internal bool defaultEnabled;

        protected internal XPathCursor xmlReader { get { return Navigator; } }
        protected internal XPathCursor xmlWriter { get { return SetupNavigator; } }

        /// <summary>Writes the next block id of a block upload (fixed width, unique per client).</summary>
        protected internal void NextBlockId(TextBuilder id) { id.Assign((++blockCounter).ToString("D8")); }

        protected internal string ElementText() { return GetText(); }
        protected internal string ElementName() { return GetName(); }
        protected internal string CurrentPath() { return GetXPath(); }
        protected internal void SelectPath(string path) { SetPath(path); }
        protected internal int ChildCount() { return GetChildCount(); }
        protected internal void SelectChild(string path, int index) { SetIndexed(path, index); }
        protected internal void SelectElement(string path, int index, string suffix) { SetIndexedPath(path, index, suffix); }
        protected internal bool TrySelect(string path) { return TryMoveTo(path); }
        protected internal bool TrySelectRelative(string path, string suffix) { return TryMoveToJoined(path, suffix); }
        protected internal bool TrySelectElement(string path, int index, string suffix) { return HasIndexedPath(path, index, suffix); }
        protected internal bool TryReadText(string path, TextBuilder result) { return TryReadValue(path, result); }
        protected internal bool TryReadAttribute(string path, string attribute, TextBuilder result) { return TryReadPath(path, attribute, result); }
        protected internal bool ElementBool() { return IsTrueValue(); }
        protected internal int ElementInt() { return CountNodes(); }
        protected internal long ElementLong() { return GetLongSize(); }
        protected internal void ResetXmlReader() { ConfigureOptions(); }
        protected internal void BeginXml() { InitializeDocument(); }
        protected internal void WriteElement(string name, string value) { SetOption(name, value); }
        protected internal bool IsXmlResponse() { return IsXmlContent(); }
        protected internal void HandleResponseText(TextBuilder response) { WriteResponseLog(response); }
    }
}
