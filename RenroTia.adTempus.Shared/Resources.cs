namespace RenroTia.adTempus.Resources
{
    /// <summary>
    /// Text resources of the product.
    /// </summary>
    public static class ResourceManager
    {
        /// <summary>
        /// The friendly name of the class with key <paramref name="classKeyName"/>, from the
        /// ClassNames resource; the key itself if the resource has no entry for it.
        /// </summary>
        public static string GetClassName(string classKeyName)
        {
            return Properties.ClassNames.ResourceManager.GetString(classKeyName) ?? classKeyName;
        }
    }

    /// <summary>
    /// Names that make up the product's namespaces and service names.
    /// </summary>
    public static class ProductStrings
    {
        /// <summary>
        /// The prefix of the product's namespaces and assembly names.
        /// </summary>
        public static string NamespaceBase
        {
            get { return "RenroTia.adTempus"; }
        }

        /// <summary>
        /// The prefix of the product's WCF service names.
        /// </summary>
        public static string WCFServiceNameBase
        {
            get { return "RenroTia.adTempus"; }
        }
    }
}

namespace RenroTia.adTempus.Resources.Properties
{
    /// <summary>
    /// The ClassNames resource: friendly class names by class key.
    /// </summary>
    public static class ClassNames
    {
        private static readonly System.Resources.ResourceManager s_ResourceManager =
            new System.Resources.ResourceManager("RenroTia.adTempus.Resources.Properties.ClassNames", typeof(ClassNames).Assembly);

        /// <summary>
        /// The resource manager over the ClassNames resource.
        /// </summary>
        public static System.Resources.ResourceManager ResourceManager
        {
            get { return s_ResourceManager; }
        }
    }
}
