using System;

namespace nsoftware.IPWorksCloud {

	/// <summary>
	///   Arguments used when receiving the results of a directory listing from a Cloud Storage service.
	/// </summary>
	/// <remarks>
	///   Arguments used when receiving the results of a directory listing from a Cloud Storage service.
	/// </remarks>
	public class CloudstorageDirListEventArgs : System.EventArgs {
		
		/// <summary>
		/// The internal fields are filled in by the component before the event is raised; the
		/// public properties are read-only apart from Accept in the certificate arguments.
		/// </summary>
		internal string _FileName = null;
		internal bool _IsDir = false;
		internal long _FileSize = 0;
		internal string _FileTime = null;
		/// <summary>
		/// Charset is not used by any member of this class.
		/// </summary>
		internal string Charset = null;

		/// <summary>
		///   The name of the file.
		/// </summary>
		/// <remarks>
		///   The name of the file.
		/// </remarks>
		public string FileName {
			get {
				return _FileName;
			}
		}

		
		/// <summary>
		///   A boolean indicating whether the file is a directory.
		/// </summary>
		/// <remarks>
		///   A boolean indicating whether the file is a directory.
		/// </remarks>
		public bool IsDir {
			get {
				return _IsDir;
			}
		}

		
		/// <summary>
		///   The size of the file in bytes.
		/// </summary>
		/// <remarks>
		///   The size of the file in bytes.
		/// </remarks>
		public long FileSize {
			get {
				return _FileSize;
			}
		}

		
		/// <summary>
		///   The timestamp of the file's modification date (if applicable).
		/// </summary>
		/// <remarks>
		///   The timestamp of the file's modification date (if applicable).
		/// </remarks>
		public string FileTime {
			get {
				return _FileTime;
			}
		}
	}
}
