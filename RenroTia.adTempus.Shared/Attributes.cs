using System;

namespace RenroTia.adTempus.Shared
{
    /// <summary>
    /// Marks a member of an extension's settings class and says where it takes part.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field)]
    public sealed class ExtensionMemberAttribute : Attribute
    {
        /// <summary>
        /// The member's text is searched by object searches.
        /// </summary>
        public bool IncludeInSearch { get; set; }

        /// <summary>
        /// The member is shown in projections of the object.
        /// </summary>
        public bool IncludeInProjection { get; set; }

        /// <summary>
        /// The member takes part in object comparisons.
        /// </summary>
        public bool IncludeInCompare { get; set; }
    }
}

namespace RenroTia.adTempus.Shared.Attributes
{
    /// <summary>
    /// Marks a public class meant for the product's own use only.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class)]
    public sealed class InternalUseAttribute : Attribute
    {
    }
}
