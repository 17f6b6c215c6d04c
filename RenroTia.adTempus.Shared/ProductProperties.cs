namespace RenroTia.adTempus.Resources
{
    /// <summary>
    /// Fills in the product's names in text that refers to its API (e.g. report scripts).
    /// </summary>
    public static class ProductProperties
    {
        /// <summary>
        /// Replaces [APINamespaceBase] with the product's namespace prefix and [APIAssemblyBase]
        /// with the base name of its API assemblies.
        /// </summary>
        public static string ReplaceTokens(string text)
        {
            return text.Replace("[APINamespaceBase]", ProductStrings.NamespaceBase).Replace("[APIAssemblyBase]", ProductStrings.NamespaceBase);
        }
    }
}
