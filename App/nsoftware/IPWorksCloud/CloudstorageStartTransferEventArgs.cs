using System;

namespace nsoftware.IPWorksCloud {

	/// <summary>
	///   Information about the start of a file download/upload.
	/// </summary>
	/// <remarks>
	///   Information about the start of a file download/upload.
	/// </remarks>
	public class CloudstorageStartTransferEventArgs : System.EventArgs {
		
		/// <summary>
		/// This value stays 0 unless the component assigns it.
		/// </summary>
		internal int _Direction = 0;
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
	}
}
