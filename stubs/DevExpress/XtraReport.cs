// Stand-in for the XtraReports report engine: the report, its detail reports and its layout.

using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Text;
using System.Xml;
using DevExpress.XtraPrinting;
using DevExpress.XtraReports.Parameters;

namespace DevExpress.XtraReports
{
    /// <summary>
    /// The language of report scripts (kept, never run).
    /// </summary>
    public enum ScriptLanguage
    {
        /// <summary>Visual Basic.</summary>
        VisualBasic
    }
}

namespace DevExpress.XtraReports.UI
{
    /// <summary>
    /// A report or detail report: bands printed over the rows of a data source.
    /// </summary>
    public class XtraReportBase : Band
    {
        /// <summary>
        /// The bands; the same collection as Controls.
        /// </summary>
        public XRControlCollection Bands
        {
            get { return Controls; }
        }

        /// <summary>The rows: a list, a BindingSource, or a Type (no rows).</summary>
        public object DataSource { get; set; }

        /// <summary>The list property of the master row that gives the rows.</summary>
        public string DataMember { get; set; }

        internal object CurrentRow { get; set; }

        /// <summary>
        /// The row being printed.
        /// </summary>
        public object GetCurrentRow()
        {
            return CurrentRow;
        }
    }

    /// <summary>
    /// Print options of a detail report.
    /// </summary>
    public class ReportPrintOptions
    {
        /// <summary>
        /// Creates the default options.
        /// </summary>
        public ReportPrintOptions()
        {
            PrintOnEmptyDataSource = true;
        }

        /// <summary>Whether headers print when there are no rows.</summary>
        public bool PrintOnEmptyDataSource { get; set; }
    }

    /// <summary>
    /// A report nested in a band of its master, printed for each master row.
    /// </summary>
    public class DetailReportBand : XtraReportBase
    {
        /// <summary>
        /// Creates the band.
        /// </summary>
        public DetailReportBand()
        {
            ReportPrintOptions = new ReportPrintOptions();
        }

        /// <summary>The print order among the detail reports of the master.</summary>
        public int Level { get; set; }

        /// <summary>Print options.</summary>
        public ReportPrintOptions ReportPrintOptions { get; private set; }
    }

    /// <summary>
    /// A report. CreateDocument writes its bands over its rows into pages of text.
    /// </summary>
    public class XtraReport : XtraReportBase, ISupportInitialize
    {
        /// <summary>
        /// Creates an empty letter-size report.
        /// </summary>
        public XtraReport()
        {
            Margins = new Margins(100, 100, 100, 100);
            PageWidth = 850;
            PageHeight = 1100;
            StyleSheet = new RangeCollection<XRControlStyle>();
            CalculatedFields = new RangeCollection<CalculatedField>();
            FormattingRuleSheet = new RangeCollection<FormattingRule>();
            Parameters = new ParameterCollection();
            PrintingSystem = new PrintingSystem();
        }

        /// <summary>The page margins.</summary>
        public Margins Margins { get; set; }

        /// <summary>The page width.</summary>
        public int PageWidth { get; set; }

        /// <summary>The page height.</summary>
        public int PageHeight { get; set; }

        /// <summary>The paper kind.</summary>
        public PaperKind PaperKind { get; set; }

        /// <summary>The paper name.</summary>
        public string PaperName { get; set; }

        /// <summary>Whether the page is turned.</summary>
        public bool Landscape { get; set; }

        /// <summary>The script language.</summary>
        public ScriptLanguage ScriptLanguage { get; set; }

        /// <summary>The designer version.</summary>
        public string Version { get; set; }

        /// <summary>The report scripts (kept, never run).</summary>
        public string ScriptsSource { get; set; }

        /// <summary>The assemblies the scripts reference.</summary>
        public string[] ScriptReferences { get; set; }

        /// <summary>The styles.</summary>
        public RangeCollection<XRControlStyle> StyleSheet { get; private set; }

        /// <summary>The calculated fields.</summary>
        public RangeCollection<CalculatedField> CalculatedFields { get; private set; }

        /// <summary>The formatting rules.</summary>
        public RangeCollection<FormattingRule> FormattingRuleSheet { get; private set; }

        /// <summary>The parameters.</summary>
        public ParameterCollection Parameters { get; private set; }

        /// <summary>Holds the built document.</summary>
        public PrintingSystem PrintingSystem { get; private set; }

        /// <summary>
        /// Builds the document.
        /// </summary>
        public void CreateDocument()
        {
            CreateDocument(false);
        }

        /// <summary>
        /// Builds the document; pages are always built at once.
        /// </summary>
        public virtual void CreateDocument(bool buildPagesInBackground)
        {
            RaiseBeforePrint();
            PrintingSystem.PageBounds = new Rectangle(0, 0, PageWidth, PageHeight);
            PrintingSystem.PageMargins = new Margins(Margins.Left, Margins.Right, Margins.Top, Margins.Bottom);
            PrintingSystem.PageSettings.PaperKind = PaperKind;
            PrintingSystem.PageSettings.PaperName = PaperName;
            PrintingSystem.PageSettings.Landscape = Landscape;
            new DocumentBuilder(this).Build();
        }

        /// <summary>
        /// Sets the rows of the report.
        /// </summary>
        protected virtual object SetDataSource(object value)
        {
            DataSource = value;
            return null;
        }

        /// <summary>
        /// Writes the layout: the report's type, from which FromStream re-creates it.
        /// </summary>
        public void SaveLayout(Stream stream)
        {
            var settings = new XmlWriterSettings { Encoding = new UTF8Encoding(false), CloseOutput = false };
            using (XmlWriter writer = XmlWriter.Create(stream, settings))
            {
                writer.WriteStartElement("XtraReportsLayout");
                writer.WriteAttributeString("Type", GetType().AssemblyQualifiedName);
                writer.WriteEndElement();
            }
        }

        /// <summary>
        /// Re-creates a report from a layout written by SaveLayout.
        /// </summary>
        public static XtraReport FromStream(Stream stream, bool loadState)
        {
            var layout = new XmlDocument();
            layout.Load(stream);
            Type type = Type.GetType(layout.DocumentElement.GetAttribute("Type"), true);
            return (XtraReport)Activator.CreateInstance(type);
        }

        /// <summary>
        /// Re-creates a report from a layout file.
        /// </summary>
        public static XtraReport FromFile(string path, bool loadState)
        {
            using (FileStream stream = File.OpenRead(path))
            {
                return FromStream(stream, loadState);
            }
        }

        void ISupportInitialize.BeginInit()
        {
        }

        void ISupportInitialize.EndInit()
        {
        }
    }
}
