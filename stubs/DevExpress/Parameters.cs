// Stand-in for the XtraReports report engine: report parameters.

using System;
using System.Linq;
using DevExpress.XtraReports.UI;

namespace DevExpress.XtraReports.Parameters
{
    /// <summary>
    /// A named value a report carries.
    /// </summary>
    public class Parameter
    {
        /// <summary>The name.</summary>
        public string Name { get; set; }

        /// <summary>The type of the value.</summary>
        public Type Type { get; set; }

        /// <summary>Whether the user is asked for it.</summary>
        public bool Visible { get; set; }

        /// <summary>The value.</summary>
        public object Value { get; set; }

        /// <summary>The prompt.</summary>
        public string Description { get; set; }

        /// <summary>The default value as text.</summary>
        public string ValueInfo { get; set; }

        /// <summary>Where the offered values come from.</summary>
        public LookUpSettings LookUpSettings { get; set; }
    }

    /// <summary>
    /// The parameters of a report.
    /// </summary>
    public class ParameterCollection : RangeCollection<Parameter>
    {
        /// <summary>
        /// The parameter of that name, ignoring case, or null.
        /// </summary>
        public Parameter this[string name]
        {
            get { return this.FirstOrDefault(p => string.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase)); }
        }
    }

    /// <summary>
    /// Where a parameter's offered values come from.
    /// </summary>
    public abstract class LookUpSettings
    {
    }

    /// <summary>
    /// Offered values taken from a data source.
    /// </summary>
    public class DynamicListLookUpSettings : LookUpSettings
    {
        /// <summary>The data source.</summary>
        public object DataSource { get; set; }
    }
}
