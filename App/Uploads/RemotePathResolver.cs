/*
 * Resolves slash-separated remote paths to resource ids by walking down from the root and caching
 * every path it meets. pathCache and idCache are parallel lists, kept aligned by index and seeded
 * with '/' for the root id. Each public operation calls ResolvePath, acts only if an id was found,
 * then updates the cache to match.
 */
namespace App.Uploads {
internal sealed class RemotePathResolver : DriveResourceClient
{
	private TransferController controller;
	/// <summary>
	/// True only while VerifyParents resolves its path; the finally block resets it even if
	/// resolution throws.
	/// </summary>
	public bool Resolving;
	private StringList idCache = new StringList();
    private StringList pathCache = new StringList();
    public RemotePathResolver(object owner, object settings, TransferController transferController): base(owner, settings)
	{
		controller = transferController;
		Resolving = false;
	}
	protected internal override void ApplyLocalFileInfo(LocalFileInfo file)
	{
		if (controller != null) controller.SetLocalFile(file);
	}

	private
	void ResetCache()
	{
		// Both lists are cleared together and the root is reloaded, so the cache restarts with one
		// entry pairing '/' with the root id.
		idCache.RemoveAll();
		pathCache.RemoveAll();
		RemoteItem root = new RemoteItem();
		this.LoadResourceMetadata("root", "id", root);
		idCache.Append(root.GetId());
		pathCache.Append("/");
	}

	private
	void CachePath(string path, string id)
	{
		// Appending to both lists at once keeps their indexes aligned; a path already cached keeps
		// its first id.
		if (pathCache.IndexOf(path) < 0)
		{
			pathCache.Append(path);
			idCache.Append(id);
		}
	}

	private
	void RemoveCachedPath(string path, bool withChildren)
	{
		if (withChildren)
		{
			TextBuilder cachedPath = new TextBuilder();
			for (int index = 0; index < pathCache.Size(); index++)
			{
				cachedPath.Assign(pathCache.ItemAt(index));
				if (cachedPath.StartsWith(path))
				{
					pathCache.RemoveAt(index);
					idCache.RemoveAt(index);
					// Stepping back re-examines the entry that shifted into the freed slot after a
					// removal.
					index--;
				}
			}
		}
		else
		{
			int position = pathCache.IndexOf(path);
			if (position > -1)
			{
				pathCache.RemoveAt(position);
				idCache.RemoveAt(position);
			}
		}
	}

	private
	void LookupCachedId(string path, TextBuilder id)
	{
		if (this.TextLength(path) == 0) path = "/";
		int position = pathCache.IndexOf(path);
		if (position > -1)
		{
			id.Assign(idCache.ItemAt(position));
		}
	}

	private
	void ResolvePath(string path, TextBuilder id, bool refresh)
	{
		if (refresh ? true : pathCache.Size() == 0)
		{
			try
			{
				ResetCache();
			}
			finally
			{
			}
		}
		this.LookupCachedId(path, id);
		if (id.Length() == 0)
		{
			TextBuilder parentPath = new TextBuilder();
			TextBuilder fileName = new TextBuilder();
			TextBuilder childPath = new TextBuilder();
			PathParser.SplitPath(path, parentPath, fileName, false);
			// The parent is resolved first, recursing until a cached ancestor is found, so each
			// uncached level costs at least one listing of its parent's children.
			ResolvePath(parentPath.GetString(), id, false);
			if (id.Length() > 0)
			{
				TextBuilder query = new TextBuilder();
				this.GetQueryParameters().Clear();
				query.AppendChar('\'');
				query.Append(id.GetString());
				query.Append("' in parents");
				// base. is needed because this class declares its own SetQueryParameter with the
				// same signature, which would otherwise be called.
				base.SetQueryParameter("q", query.GetString());
				bool found = false;
				do
				{
					try
					{
						this.ListNextResources();
					}
					finally
					{
					}
					for (int index = 0; index < GetResourceItems().Size(); index++)
					{
						RemoteItem item = (RemoteItem)GetResourceItems().ItemAt(index);
						// A child path is the parent part, a slash and the item name, so parent
						// 'a' with child 'b' gives 'a/b'.
						childPath.Assign(parentPath.GetString());
						childPath.AppendChar('/');
						childPath.Append(item.GetName());
						CachePath(childPath.GetString(), item.GetId());
						if (childPath.EqualsText(path))
						{
							id.Assign(item.GetId());
							found = true;
							// The break leaves only the for loop; paging continues while a page
							// token remains, so later pages are still cached.
							break;
						}
					}
				}while (this.TextLength(this.GetFileListPageToken()) > 0);
				if (!found)
				{
					// id is emptied before the throw, so a caller that catches the error, as
					// SetResumeUrl does, sees no id.
					id.Clear();
					TextBuilder message = new TextBuilder();
					message.Assign("File not found: ");
					message.Append(path);
					throw new ProviderException(604, message.GetString());
				}
			}
		}
	}

	public
	void Delete(string path)
	{
		TextBuilder id = new TextBuilder();
		ResolvePath(path, id, false);
		if (id.Length() > 0)
		{
			DeleteFile(id.GetString());
			// Only the exact path entry is dropped; cached descendants stay, unlike in Trash.
			this.RemoveCachedPath(path, false);
		}
	}

	public
	void SetParentIds(string path)
	{
		TextBuilder id = new TextBuilder();
		ResolvePath(path, id, false);
		if (id.Length() > 0)
		{
			WriteRaw(id.GetString(), "");
		}
	}

	public
	bool SetResumeUrl(string path)
	{
		TextBuilder id = new TextBuilder();
		try
		{
			ResolvePath(path, id, false);
		}
		catch (ProviderException)
		{
		}
		return id.Length() > 0;
	}

	public
	void VerifyParents(string path)
	{
		TextBuilder id = new TextBuilder();
		try
		{
			Resolving = true;
			ResolvePath(path, id, false);
		}
		finally
		{
			Resolving = false;
		}
		if (id.Length() > 0)
		{
			TextBuilder query = new TextBuilder();
			this.GetQueryParameters().Clear();
			query.AppendChar('\'');
			query.Append(id.GetString());
			query.Append("' in parents");
			base.SetQueryParameter("q", query.GetString());
			do
			{
				this.ListNextResources();
			}while (this.TextLength(this.GetFileListPageToken()) > 0);
		}
	}

	public
	void Rename(string path, string folderName)
	{
		TextBuilder id = new TextBuilder();
		ResolvePath(path, id, false);
		if (id.Length() > 0)
		{
			RemoteItem folder = new RemoteItem();
			TextBuilder folderPath = new TextBuilder();
			string folderId;
			// A folder is created inside the resolved item, and its metadata is read so the child
			// path can be cached as path, slash, returned name.
			folderId = CreateFolder(folderName, id.GetString());
			this.LoadResourceMetadata(folderId, "*", folder);
			folderPath.Assign(path);
			folderPath.AppendChar('/');
			folderPath.Append(folder.GetName());
			CachePath(folderPath.GetString(), folder.GetId());
		}
	}

	public
	void Trash(string path)
	{
		TextBuilder id = new TextBuilder();
		ResolvePath(path, id, false);
		if (id.Length() > 0)
		{
			DeleteFile(id.GetString());
			this.RemoveCachedPath(path, true);
		}
	}

	public
	void IsDefinedPair(string path, string newName)
	{
		TextBuilder id = new TextBuilder();
		ResolvePath(path, id, false);
		if (id.Length() > 0)
		{
			RemoteItem item = new RemoteItem();
			TextBuilder parentPath = new TextBuilder();
			TextBuilder fileName = new TextBuilder();
			this.LoadResourceMetadata(id.GetString(), "*", item);
			item.SetName(newName);
			// The locally renamed item is sent as the only resource entry; the old cache entry is
			// then replaced by parent part, slash, new name.
			GetResourceItems().Clear();
			GetResourceItems().Add(item);
			UploadExistingResource(item.GetId());
			this.RemoveCachedPath(path, false);
			PathParser.SplitPath(path, parentPath, fileName, false);
			parentPath.AppendChar('/');
			parentPath.Append(item.GetName());
			CachePath(parentPath.GetString(), item.GetId());
		}
	}

	public
	void SetQueryParameter(string path, string target)
	{
		TextBuilder id = new TextBuilder();
		ResolvePath(path, id, false);
		if (id.Length() > 0)
		{
			RemoteItem source = new RemoteItem();
			RemoteItem created = new RemoteItem();
			TextBuilder createdPath = new TextBuilder();
			GetResourceItems().Clear();
			// The resolved id becomes the new resource's parent through a single template item,
			// and the list is cleared again after creation.
			source.SetParents(id.GetString());
			GetResourceItems().Add(source);
			string createdId;
			createdId = CreateResource(target, "");
			GetResourceItems().Clear();
			this.LoadResourceMetadata(createdId, "*", created);
			createdPath.Assign(path);
			createdPath.AppendChar('/');
			createdPath.Append(created.GetName());
			CachePath(createdPath.GetString(), created.GetId());
		}
	}

}
}
