// Stand-in for the XtraReports report engine: the printing system that holds a built document
// as pages of text, with its bookmarks (document map).

using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;

namespace DevExpress.XtraPrinting
{
    /// <summary>
    /// Inner spacing of a control or band.
    /// </summary>
    public struct PaddingInfo
    {
        /// <summary>
        /// Creates the padding.
        /// </summary>
        public PaddingInfo(int left, int right, int top, int bottom, float dpi)
        {
            Left = left;
            Right = right;
            Top = top;
            Bottom = bottom;
            Dpi = dpi;
        }

        /// <summary>Left padding.</summary>
        public int Left { get; set; }

        /// <summary>Right padding.</summary>
        public int Right { get; set; }

        /// <summary>Top padding.</summary>
        public int Top { get; set; }

        /// <summary>Bottom padding.</summary>
        public int Bottom { get; set; }

        /// <summary>Units per inch of the values.</summary>
        public float Dpi { get; set; }
    }

    /// <summary>
    /// Where a control's text sits.
    /// </summary>
    public enum TextAlignment
    {
        /// <summary>Top left.</summary>
        TopLeft,
        /// <summary>Top centre.</summary>
        TopCenter,
        /// <summary>Top right.</summary>
        TopRight
    }

    /// <summary>
    /// How a picture is sized.
    /// </summary>
    public enum ImageSizeMode
    {
        /// <summary>The control takes the picture's size.</summary>
        AutoSize
    }

    /// <summary>
    /// The sides of a control that have a border.
    /// </summary>
    [Flags]
    public enum BorderSide
    {
        /// <summary>No border.</summary>
        None = 0,
        /// <summary>Left side.</summary>
        Left = 1,
        /// <summary>Top side.</summary>
        Top = 2,
        /// <summary>Right side.</summary>
        Right = 4,
        /// <summary>Bottom side.</summary>
        Bottom = 8
    }

    /// <summary>
    /// Arguments of a margins change of the printing system.
    /// </summary>
    public class MarginsChangeEventArgs : EventArgs
    {
    }

    /// <summary>
    /// The paper settings of a printing system.
    /// </summary>
    public class PrintingPageSettings
    {
        /// <summary>The paper kind.</summary>
        public PaperKind PaperKind { get; set; }

        /// <summary>The paper name.</summary>
        public string PaperName { get; set; }

        /// <summary>Whether the page is turned.</summary>
        public bool Landscape { get; set; }
    }

    /// <summary>
    /// Holds the document a report builds and the page setup it was built with.
    /// </summary>
    public class PrintingSystem
    {
        /// <summary>
        /// Creates an empty printing system.
        /// </summary>
        public PrintingSystem()
        {
            Document = new Document();
            PageSettings = new PrintingPageSettings();
            PageMargins = new Margins();
        }

        /// <summary>The built document.</summary>
        public Document Document { get; private set; }

        /// <summary>The page size.</summary>
        public Rectangle PageBounds { get; set; }

        /// <summary>The page margins.</summary>
        public Margins PageMargins { get; set; }

        /// <summary>The paper settings.</summary>
        public PrintingPageSettings PageSettings { get; private set; }
    }

    /// <summary>
    /// A built document: its pages as text and its document map.
    /// </summary>
    public class Document
    {
        /// <summary>
        /// Creates an empty document.
        /// </summary>
        public Document()
        {
            Pages = new List<string>();
            BookmarkNodes = new List<BookmarkNode>();
        }

        /// <summary>The text of each page, in order.</summary>
        public List<string> Pages { get; private set; }

        /// <summary>The top-level nodes of the document map.</summary>
        public List<BookmarkNode> BookmarkNodes { get; private set; }

        /// <summary>
        /// The text of all pages, each page followed by a rule.
        /// </summary>
        public override string ToString()
        {
            return string.Join(Environment.NewLine, Pages.ConvertAll(p => p + Environment.NewLine + new string('-', 40)));
        }
    }

    /// <summary>
    /// One entry of the document map.
    /// </summary>
    public class BookmarkNode
    {
        /// <summary>
        /// Creates a node.
        /// </summary>
        public BookmarkNode(string text, int pageIndex)
        {
            Text = text;
            PageIndex = pageIndex;
            Nodes = new List<BookmarkNode>();
        }

        /// <summary>The text shown in the map.</summary>
        public string Text { get; set; }

        /// <summary>The zero-based page the entry points at.</summary>
        public int PageIndex { get; set; }

        /// <summary>The child entries.</summary>
        public List<BookmarkNode> Nodes { get; private set; }
    }
}
