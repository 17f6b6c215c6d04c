using System;

namespace nsoftware.IPWorksCloud {

	/// <summary>
	///   Information about errors during data delivery.
	/// </summary>
	/// <remarks>
	///   Information about errors during data delivery.
	/// </remarks>
	public class CloudstorageErrorEventArgs : System.EventArgs {
		
		/// <summary>
		/// Both fields keep their defaults of 0 and null unless the component sets them before
		/// raising the event.
		/// </summary>
		internal int _ErrorCode = 0;
		internal string _Description = null;
		internal string Charset = null;

		/// <summary>
		///   The IPWorksCloud error code sent by the service provider.
		/// </summary>
		/// <remarks>
		///   The IPWorksCloud error code sent by the service provider.
		/// </remarks>
		public int ErrorCode {
			get {
				return _ErrorCode;
			}
		}

		
		/// <summary>
		///   The error description.
		/// </summary>
		/// <remarks>
		///   The error description.
		/// </remarks>
		public string Description {
			get {
				return _Description;
			}
		}
	}
}
