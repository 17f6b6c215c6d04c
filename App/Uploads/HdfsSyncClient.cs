/*
 * Exposes single-path calls over HdfsClientCore, each forwarding to one core operation, such as
 * delete, list, mkdirs, download, an existence check or a rename within the same folder. It also
 * formats millisecond timestamps.
 */
namespace App.Uploads
{
	internal sealed class HdfsSyncClient : HdfsClientCore
	{
		private TransferController controller;

		private DateConverter dateConverter = new DateConverter();

		private TextBuilder timestamp = new TextBuilder();

		public HdfsSyncClient(object owner, object context, TransferController controller) : base(owner, context)
		{
			this.controller = controller;
		}

		/// <summary>
		/// Formats milliseconds with the pattern below. If conversion throws, it returns the number
		/// itself as text.
		/// </summary>
		public string FormatTimestamp(long value)
		{
			this.timestamp.Clear();
			try
			{
				this.dateConverter.SetMillis(value);
				this.dateConverter.Format(this.timestamp, "yyyy-MM-ddTHH:mm:ss.xxx'Z'");
			}
			catch (System.Exception)
			{
				this.timestamp.SetLong(value);
			}
			return this.timestamp.GetString();
		}

		public void AppendFile(string path)
		{
			// The delete's recursive field follows the RecursiveDelete setting.
			this.DeleteDirectory(path);
		}

		public void ContainsName(string path)
		{
			// Makes a fresh status the only cache entry, so DownloadFile's folder check uses it
			// without a second request.
			FileStatusInfo status = new FileStatusInfo();
			this.FetchFileStatus(path, status);
			this.IsJson().Clear();
			this.IsJson().Add(status);
			this.DownloadFile(path);
		}

		public bool CreateFile(string path)
		{
			FileStatusInfo status = new FileStatusInfo();
			bool exists;
			// Any ProviderException from GETFILESTATUS, whatever its code, is reported as "does
			// not exist".
			try
			{
				this.FetchFileStatus(path, status);
				exists = true;
			}
			catch (ProviderException)
			{
				exists = false;
			}
			return exists;
		}

		public void SetAuthUser(string path)
		{
			this.ListDirectory(path);
		}

		public void IsDefined(string path)
		{
			this.CreateDirectory(path);
		}

		public void AppendToFile(string path)
		{
			this.AppendFile(path);
		}

		public void RenameFile(string path, string newName)
		{
			TextBuilder target = new TextBuilder();
			target.Assign(path);
			// Keeps the folder part, so "/a/b.txt" with "c.txt" gives "/a/c.txt". A path without a
			// slash leaves only newName.
			target.KeepRange(0, target.LastIndexOf('/') + 1);
			target.Append(newName);
			base.RenameFile(path, target.GetString());
		}

		public void CreateFileFromPath(string path)
		{
			base.CreateFile(path);
		}
	}
}
