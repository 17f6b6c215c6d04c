namespace App.Uploads
{
    /// <summary>
    /// Request pieces the Box (BoxClient) and Azure Files (FileStoreBase) clients share.
    /// </summary>
    internal abstract partial class PathParser
    {
        /// <summary>
        /// Serves a Config setting that holds a base URL: a query answers it, a value is kept
        /// without its trailing slash.
        /// </summary>
        protected internal static string UrlSetting(ConfigProperty property, TextBuilder url)
        {
            if (property.IsQuery())
            {
                return url.GetString();
            }
            url.Assign(property.GetValue());
            url.TrimEnd('/');
            return "";
        }

        /// <summary>
        /// The URL with the extra fields appended as its query string.
        /// </summary>
        protected internal string WithExtraFields(string url)
        {
            TextBuilder requestUrl = new TextBuilder();
            requestUrl.Assign(url);
            for (int i = 0; i < ExtraFields.Size(); i++)
            {
                HeaderEntry field = (HeaderEntry)ExtraFields[i];
                requestUrl.AppendChar(i == 0 ? '?' : '&');
                requestUrl.AppendEncoded(field.GetName());
                requestUrl.AppendChar('=');
                requestUrl.AppendEncoded(field.GetValue());
            }
            return requestUrl.GetString();
        }
    }
}
