// Stand-in for the XtraReports report engine: report controls, their bindings and summaries.

using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;
using DevExpress.Utils;
using DevExpress.XtraPrinting;

namespace DevExpress.XtraReports.UI
{
    /// <summary>
    /// A collection that also takes several items at once.
    /// </summary>
    public class RangeCollection<T> : Collection<T>
    {
        /// <summary>
        /// Adds the items in order.
        /// </summary>
        public void AddRange(params T[] items)
        {
            foreach (T item in items)
            {
                Add(item);
            }
        }
    }

    /// <summary>
    /// The child controls (or bands) of a control. A control already held is not added again.
    /// </summary>
    public class XRControlCollection : RangeCollection<XRControl>
    {
        private readonly XRControl owner;

        internal XRControlCollection(XRControl owner)
        {
            this.owner = owner;
        }

        /// <summary>
        /// Moves a child to the given position.
        /// </summary>
        public void SetChildIndex(XRControl control, int index)
        {
            if (Remove(control))
            {
                Insert(index, control);
            }
        }

        /// <inheritdoc />
        protected override void InsertItem(int index, XRControl item)
        {
            if (!Contains(item))
            {
                item.Parent = owner;
                base.InsertItem(index, item);
            }
        }
    }

    /// <summary>
    /// Which style values a control uses from its own settings.
    /// </summary>
    public class StylePriority
    {
        /// <summary>Own font.</summary>
        public bool UseFont { get; set; }

        /// <summary>Own alignment.</summary>
        public bool UseTextAlignment { get; set; }

        /// <summary>Own fore colour.</summary>
        public bool UseForeColor { get; set; }

        /// <summary>Own back colour.</summary>
        public bool UseBackColor { get; set; }

        /// <summary>Own border colour.</summary>
        public bool UseBorderColor { get; set; }

        /// <summary>Own borders.</summary>
        public bool UseBorders { get; set; }

        /// <summary>Own border width.</summary>
        public bool UseBorderWidth { get; set; }
    }

    /// <summary>
    /// Names of report-script handlers; they are kept but not run.
    /// </summary>
    public class XRControlScripts
    {
        /// <summary>Before-print handler.</summary>
        public string OnBeforePrint { get; set; }

        /// <summary>Summary-calculated handler.</summary>
        public string OnSummaryCalculated { get; set; }

        /// <summary>Preview click handler.</summary>
        public string OnPreviewClick { get; set; }

        /// <summary>Preview mouse-move handler.</summary>
        public string OnPreviewMouseMove { get; set; }

        /// <summary>Evaluate-binding handler.</summary>
        public string OnEvaluateBinding { get; set; }
    }

    /// <summary>
    /// Binds a control property ("Text", "Bookmark", "Tag") to a path of the current row.
    /// </summary>
    public class XRBinding
    {
        /// <summary>
        /// Creates a binding without a format.
        /// </summary>
        public XRBinding(string propertyName, object dataSource, string dataMember)
            : this(propertyName, dataSource, dataMember, null)
        {
        }

        /// <summary>
        /// Creates a binding whose value is written through a format string.
        /// </summary>
        public XRBinding(string propertyName, object dataSource, string dataMember, string formatString)
        {
            PropertyName = propertyName;
            DataSource = dataSource;
            DataMember = dataMember;
            FormatString = formatString;
        }

        /// <summary>The bound property.</summary>
        public string PropertyName { get; private set; }

        /// <summary>The source named at design time.</summary>
        public object DataSource { get; private set; }

        /// <summary>The path of the value, e.g. "Job.Name".</summary>
        public string DataMember { get; private set; }

        /// <summary>The format, e.g. "{0:yyyy-MM-dd}".</summary>
        public string FormatString { get; private set; }
    }

    /// <summary>
    /// The bindings of a control.
    /// </summary>
    public class XRBindingCollection : RangeCollection<XRBinding>
    {
        /// <summary>
        /// Adds a binding made from its parts.
        /// </summary>
        public void Add(string propertyName, object dataSource, string dataMember, string formatString)
        {
            Add(new XRBinding(propertyName, dataSource, dataMember, formatString));
        }
    }

    /// <summary>
    /// Base of every report element: bands, labels, panels and the report itself.
    /// </summary>
    public class XRControl : Component
    {
        private static Font defaultFont;

        /// <summary>
        /// Creates a visible control of the default size.
        /// </summary>
        public XRControl()
        {
            Controls = new XRControlCollection(this);
            DataBindings = new XRBindingCollection();
            FormattingRules = new RangeCollection<FormattingRule>();
            StylePriority = new StylePriority();
            Scripts = new XRControlScripts();
            SizeF = new SizeF(100f, 23f);
            Visible = true;
        }

        /// <summary>Raised before the control is written into the document.</summary>
        public event PrintEventHandler BeforePrint;

        /// <summary>The control's name.</summary>
        public string Name { get; set; }

        /// <summary>The static text.</summary>
        public string Text { get; set; }

        /// <summary>The font; when unset, the parent's.</summary>
        public Font Font { get; set; }

        /// <summary>The text colour.</summary>
        public Color ForeColor { get; set; }

        /// <summary>The background colour.</summary>
        public Color BackColor { get; set; }

        /// <summary>The border colour.</summary>
        public Color BorderColor { get; set; }

        /// <summary>The sides with a border.</summary>
        public BorderSide Borders { get; set; }

        /// <summary>The border width.</summary>
        public float BorderWidth { get; set; }

        /// <summary>The inner spacing.</summary>
        public PaddingInfo Padding { get; set; }

        /// <summary>The text alignment.</summary>
        public TextAlignment TextAlignment { get; set; }

        /// <summary>The location within the parent.</summary>
        public PointFloat LocationFloat { get; set; }

        /// <summary>The size.</summary>
        public SizeF SizeF { get; set; }

        /// <summary>The location, rounded to whole units.</summary>
        public Point Location
        {
            get { return new Point((int)LocationFloat.X, (int)LocationFloat.Y); }
            set { LocationFloat = new PointFloat(value.X, value.Y); }
        }

        /// <summary>The left edge.</summary>
        public float LeftF
        {
            get { return LocationFloat.X; }
            set { LocationFloat = new PointFloat(value, LocationFloat.Y); }
        }

        /// <summary>The width.</summary>
        public float WidthF
        {
            get { return SizeF.Width; }
            set { SizeF = new SizeF(value, SizeF.Height); }
        }

        /// <summary>The height.</summary>
        public float HeightF
        {
            get { return SizeF.Height; }
            set { SizeF = new SizeF(SizeF.Width, value); }
        }

        /// <summary>Whether the control grows to fit its text.</summary>
        public bool CanGrow { get; set; }

        /// <summary>Whether the control shrinks when its text is empty.</summary>
        public bool CanShrink { get; set; }

        /// <summary>Whether the control is printed.</summary>
        public bool Visible { get; set; }

        /// <summary>Which own style values are used.</summary>
        public StylePriority StylePriority { get; private set; }

        /// <summary>The data bindings.</summary>
        public XRBindingCollection DataBindings { get; private set; }

        /// <summary>The script handler names.</summary>
        public XRControlScripts Scripts { get; private set; }

        /// <summary>The control whose bookmark is the parent of this one's.</summary>
        public XRControl BookmarkParent { get; set; }

        /// <summary>Rules that change the control's look per row.</summary>
        public RangeCollection<FormattingRule> FormattingRules { get; private set; }

        /// <summary>The child controls.</summary>
        public XRControlCollection Controls { get; private set; }

        internal XRControl Parent { get; set; }

        /// <summary>
        /// The font the control prints with: its own, else its parent's, else the default.
        /// </summary>
        public Font GetEffectiveFont()
        {
            if (Font != null)
            {
                return Font;
            }
            if (Parent != null)
            {
                return Parent.GetEffectiveFont();
            }
            return defaultFont ?? (defaultFont = new Font("Verdana", 8.25f));
        }

        internal void RaiseBeforePrint()
        {
            BeforePrint?.Invoke(this, new PrintEventArgs());
        }
    }

    /// <summary>
    /// How null values of a label are treated.
    /// </summary>
    public enum ValueSuppressType
    {
        /// <summary>Printed as empty text.</summary>
        Leave,
        /// <summary>The label is left out.</summary>
        SuppressAndShrink
    }

    /// <summary>
    /// The function of a summary.
    /// </summary>
    public enum SummaryFunc
    {
        /// <summary>Number of values.</summary>
        Count,
        /// <summary>Sum of the values.</summary>
        Sum
    }

    /// <summary>
    /// The range a summary covers.
    /// </summary>
    public enum SummaryRunning
    {
        /// <summary>The rows of the enclosing group.</summary>
        Group,
        /// <summary>All rows so far.</summary>
        Report
    }

    /// <summary>
    /// A summary of a label's bound value over several rows.
    /// </summary>
    public class XRSummary
    {
        /// <summary>
        /// Creates a sum summary.
        /// </summary>
        public XRSummary()
        {
            Func = SummaryFunc.Sum;
        }

        /// <summary>The function.</summary>
        public SummaryFunc Func { get; set; }

        /// <summary>The range covered.</summary>
        public SummaryRunning Running { get; set; }

        /// <summary>The format of the result.</summary>
        public string FormatString { get; set; }

        /// <summary>Whether null values are left out.</summary>
        public bool IgnoreNullValues { get; set; }
    }

    /// <summary>
    /// A text control.
    /// </summary>
    public class XRLabel : XRControl
    {
        /// <summary>Whether the width follows the text.</summary>
        public bool AutoWidth { get; set; }

        /// <summary>Whether long text wraps.</summary>
        public bool WordWrap { get; set; }

        /// <summary>Whether the text may hold line breaks.</summary>
        public bool Multiline { get; set; }

        /// <summary>The summary printed instead of the row value.</summary>
        public XRSummary Summary { get; set; }

        /// <summary>How a null value is printed.</summary>
        public ValueSuppressType ProcessNullValues { get; set; }
    }

    /// <summary>
    /// Prints the page number; {0} is the page, {1} the page count.
    /// </summary>
    public class XRPageInfo : XRControl
    {
        /// <summary>The format.</summary>
        public string Format { get; set; }
    }

    /// <summary>
    /// A picture; it leaves no text in the document.
    /// </summary>
    public class XRPictureBox : XRControl
    {
        /// <summary>The picture.</summary>
        public Image Image { get; set; }

        /// <summary>How it is sized.</summary>
        public ImageSizeMode Sizing { get; set; }
    }

    /// <summary>
    /// A container of controls.
    /// </summary>
    public class XRPanel : XRControl
    {
    }
}
