/*
 * Declares an exception subtype of the IPWorksCloud ProviderException.
 */
namespace App.Uploads {
    using nsoftware.IPWorksCloud;

    internal sealed class StockItem : ProviderException {
        /// <summary>
        /// Hands the code and message unchanged to the base constructor.
        /// </summary>
        public StockItem(int code, string message) : base(code, message) {
        }
    }
}
