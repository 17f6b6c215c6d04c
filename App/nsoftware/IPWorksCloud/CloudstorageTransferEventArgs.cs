using System;

namespace nsoftware.IPWorksCloud {

	/// <summary>
	///   Reports the data being sent with each call to Transfer.
	/// </summary>
	/// <remarks>
	///   Reports the data being sent with each call to Transfer.
	/// </remarks>
	public class CloudstorageTransferEventArgs : System.EventArgs {
		
		internal int _Direction = 0;
		internal long _BytesTransferred = 0;
		internal int _PercentDone = 0;
		/// <summary>
		/// TextB holds raw bytes, and Text decodes them with Charset each time it is read.
		/// </summary>
		internal byte[] _TextB = null;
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
		///   The number of bytes transferred so far.
		/// </summary>
		/// <remarks>
		///   The number of bytes transferred so far.
		/// </remarks>
		public long BytesTransferred {
			get {
				return _BytesTransferred;
			}
		}

		
		/// <summary>
		///   The percent of the total number of bytes transferred from the source file so far.
		/// </summary>
		/// <remarks>
		///   The percent of the total number of bytes transferred from the source file so far.
		/// </remarks>
		public int PercentDone {
			get {
				return _PercentDone;
			}
		}
		
		/// <summary>
		///   The chunk of text being transferred.
		/// </summary>
		/// <remarks>
		///   The chunk of text being transferred.
		/// </remarks>
		public byte[] TextB {
			get {
				return _TextB;
			}
		}
		public string Text
		{
			// Decoding happens on every read, so a caller that reads Text repeatedly should keep
			// the resulting string.
			get { return App.Uploads.StringDecoder.Decode(TextB, Charset); }
		}
	}
}
