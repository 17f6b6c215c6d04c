// Stand-in for the XtraReports report engine: the small value types of DevExpress.Utils.

namespace DevExpress.Utils
{
    /// <summary>
    /// A point with single-precision coordinates, the location of a report control.
    /// </summary>
    public struct PointFloat
    {
        /// <summary>
        /// Creates the point.
        /// </summary>
        public PointFloat(float x, float y)
        {
            X = x;
            Y = y;
        }

        /// <summary>
        /// The horizontal coordinate.
        /// </summary>
        public float X { get; set; }

        /// <summary>
        /// The vertical coordinate.
        /// </summary>
        public float Y { get; set; }
    }

    /// <summary>
    /// A Boolean that may also be left at its default.
    /// </summary>
    public enum DefaultBoolean
    {
        /// <summary>Not set.</summary>
        Default,
        /// <summary>False.</summary>
        False
    }
}
