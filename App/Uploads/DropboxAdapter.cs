namespace App.Uploads
{
    /// <summary>
    /// Maps the transfer controller's seven actions onto DropboxRequest (provider 2). Paths are
    /// Dropbox paths such as "/dir/file.txt"; the root is "" or "/".
    /// </summary>
    internal sealed class DropboxAdapter : DropboxRequest
    {
        /// <summary>
        /// Creates the adapter for its owner (the event bridge); the controller is not needed here.
        /// </summary>
        public DropboxAdapter(object owner, object context, object controller) : base(owner, context)
        {
        }

        /// <summary>
        /// Lists a folder, following the page cursor to the end; every listing starts afresh.
        /// </summary>
        public void ListWholeFolder(string path)
        {
            SetChangeMarker("");
            SetFolderCursor("");
            do
            {
                ListFolderAll(path);
            }
            while (TextLength(GetNodes()) > 0);
        }

        /// <summary>
        /// Renames an item within its folder.
        /// </summary>
        public void RenameItem(string path, string newName)
        {
            TextBuilder target = new TextBuilder();
            target.Assign(path);
            target.KeepRange(0, target.LastIndexOf('/') + 1);
            target.Append(newName);
            MoveResource(path, target.GetString());
        }

        /// <summary>
        /// True when an item exists at the path.
        /// </summary>
        public bool ItemExists(string path)
        {
            try
            {
                FetchMetadata(path, new MetadataEntry());
                return true;
            }
            catch (ProviderException)
            {
                return false;
            }
        }
    }
}
