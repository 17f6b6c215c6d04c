// Stand-in for the XtraReports report engine: bands, group fields, calculated fields,
// formatting rules and styles.

using DevExpress.Utils;
using DevExpress.XtraPrinting;

namespace DevExpress.XtraReports.UI
{
    /// <summary>
    /// A horizontal section of a report that holds controls.
    /// </summary>
    public class Band : XRControl
    {
    }

    /// <summary>
    /// Printed once per row.
    /// </summary>
    public class DetailBand : Band
    {
        /// <summary>
        /// Creates the band.
        /// </summary>
        public DetailBand()
        {
            SortFields = new RangeCollection<GroupField>();
        }

        /// <summary>The fields the rows are sorted by, after the group fields.</summary>
        public RangeCollection<GroupField> SortFields { get; private set; }
    }

    /// <summary>
    /// Printed at the top of every page, inside the margin.
    /// </summary>
    public class TopMarginBand : Band
    {
    }

    /// <summary>
    /// Printed at the bottom of every page, inside the margin.
    /// </summary>
    public class BottomMarginBand : Band
    {
    }

    /// <summary>
    /// Printed at the top of every page, below the top margin.
    /// </summary>
    public class PageHeaderBand : Band
    {
    }

    /// <summary>
    /// Printed once before the rows of its report.
    /// </summary>
    public class ReportHeaderBand : Band
    {
    }

    /// <summary>
    /// Printed once after the rows of its report.
    /// </summary>
    public class ReportFooterBand : Band
    {
    }

    /// <summary>
    /// Printed when a group starts. The highest level is the outermost group; a header without
    /// group fields makes one group of all rows.
    /// </summary>
    public class GroupHeaderBand : Band
    {
        /// <summary>
        /// Creates the band.
        /// </summary>
        public GroupHeaderBand()
        {
            GroupFields = new RangeCollection<GroupField>();
        }

        /// <summary>The fields whose values make the group.</summary>
        public RangeCollection<GroupField> GroupFields { get; private set; }

        /// <summary>Whether the header is printed again on each page the group spans.</summary>
        public bool RepeatEveryPage { get; set; }

        /// <summary>The nesting level.</summary>
        public int Level { get; set; }
    }

    /// <summary>
    /// Printed when the group of the header of the same level ends.
    /// </summary>
    public class GroupFooterBand : Band
    {
        /// <summary>The nesting level.</summary>
        public int Level { get; set; }
    }

    /// <summary>
    /// Sort order of a group or sort field.
    /// </summary>
    public enum XRColumnSortOrder
    {
        /// <summary>Lowest first.</summary>
        Ascending
    }

    /// <summary>
    /// A field that rows are grouped or sorted by.
    /// </summary>
    public class GroupField
    {
        /// <summary>
        /// Creates an ascending field.
        /// </summary>
        public GroupField(string fieldName)
            : this(fieldName, XRColumnSortOrder.Ascending)
        {
        }

        /// <summary>
        /// Creates a field with a sort order.
        /// </summary>
        public GroupField(string fieldName, XRColumnSortOrder sortOrder)
        {
            FieldName = fieldName;
            SortOrder = sortOrder;
        }

        /// <summary>The path of the field.</summary>
        public string FieldName { get; private set; }

        /// <summary>The sort order.</summary>
        public XRColumnSortOrder SortOrder { get; private set; }
    }

    /// <summary>
    /// Type of a calculated field's value.
    /// </summary>
    public enum FieldType
    {
        /// <summary>Not converted.</summary>
        None,
        /// <summary>A 32-bit integer.</summary>
        Int32
    }

    /// <summary>
    /// A field computed from an expression over the row, e.g. "[A] + [B]".
    /// </summary>
    public class CalculatedField
    {
        /// <summary>The name bindings use.</summary>
        public string Name { get; set; }

        /// <summary>The expression.</summary>
        public string Expression { get; set; }

        /// <summary>The type of the value.</summary>
        public FieldType FieldType { get; set; }

        /// <summary>The list whose rows the field belongs to; empty for the report's rows.</summary>
        public string DataMember { get; set; }
    }

    /// <summary>
    /// What a formatting rule changes.
    /// </summary>
    public class RuleFormatting
    {
        /// <summary>The visibility set when the condition holds.</summary>
        public DefaultBoolean Visible { get; set; }
    }

    /// <summary>
    /// Changes a control's look when its condition holds for the current row.
    /// </summary>
    public class FormattingRule
    {
        /// <summary>
        /// Creates a rule that changes nothing.
        /// </summary>
        public FormattingRule()
        {
            Formatting = new RuleFormatting();
        }

        /// <summary>The rule's name.</summary>
        public string Name { get; set; }

        /// <summary>The condition, e.g. "[A.B]=false".</summary>
        public string Condition { get; set; }

        /// <summary>What changes when the condition holds.</summary>
        public RuleFormatting Formatting { get; private set; }
    }

    /// <summary>
    /// A named style.
    /// </summary>
    public class XRControlStyle
    {
        /// <summary>The style's name.</summary>
        public string Name { get; set; }

        /// <summary>The padding.</summary>
        public PaddingInfo Padding { get; set; }
    }
}
