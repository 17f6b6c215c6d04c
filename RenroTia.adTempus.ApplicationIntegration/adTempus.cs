namespace RenroTia.adTempus.ApplicationIntegration
{
    /// <summary>
    /// A class providing user scripts access to the adTempus job context through the static members
    /// inherited from <see cref="ScriptHostInterface"/>.
    /// </summary>
    public sealed class adTempus : ScriptHostInterface
    {
        /// <summary>
        /// Internal constructor, so scripts use the inherited static members through the type name
        /// and never create an instance.
        /// </summary>
        internal adTempus()
        {
        }
    }
}
