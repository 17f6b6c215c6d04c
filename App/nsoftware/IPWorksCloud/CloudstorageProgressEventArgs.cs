using System;

namespace nsoftware.IPWorksCloud {

	/// <summary>
	///   Fires once as a file is uploaded/downloaded, and when the progress is made.
	/// </summary>
	/// <remarks>
	///   Fires once as a file is uploaded/downloaded, and when the progress is made.
	/// </remarks>
	public class CloudstorageProgressEventArgs : System.EventArgs {
		
		internal int _Direction = 0;
		internal long _BytesTransferred = 0;
		/// <summary>
		/// Nothing here ties PercentDone to BytesTransferred and TotalBytes; each field holds
		/// whatever the component stored.
		/// </summary>
		internal long _TotalBytes = 0;
		internal int _PercentDone = 0;
		internal string Charset = null;

		/// <summary>
		///   The direction of the file transfer.
		/// </summary>
		/// <remarks>
		///   The direction of the file transfer.
		/// </remarks>
		public int Direction {
			get {
				return _Direction;
			}
		}

		
		/// <summary>
		///   The number of bytes transferred.
		/// </summary>
		/// <remarks>
		///   The number of bytes transferred.
		/// </remarks>
		public long BytesTransferred {
			get {
				return _BytesTransferred;
			}
		}

		
		/// <summary>
		///   The total number of bytes transferred.
		/// </summary>
		/// <remarks>
		///   The total number of bytes transferred.
		/// </remarks>
		public long TotalBytes {
			get {
				return _TotalBytes;
			}
		}

		
		/// <summary>
		///   The number of bytes transferred so far, as a percentage of the total size of the file.
		/// </summary>
		/// <remarks>
		///   The number of bytes transferred so far, as a percentage of the total size of the file.
		/// </remarks>
		public int PercentDone {
			get {
				return _PercentDone;
			}
		}
	}
}
