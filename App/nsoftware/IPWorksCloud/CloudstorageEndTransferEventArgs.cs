using System;

namespace nsoftware.IPWorksCloud {

	/// <summary>
	///   Information about the completion of a file download/upload.
	/// </summary>
	/// <remarks>
	///   Information about the completion of a file download/upload.
	/// </remarks>
	public class CloudstorageEndTransferEventArgs : System.EventArgs {
		
		/// <summary>
		/// Direction is a plain int here, and the same int appears in the start, progress and
		/// transfer arguments.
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
