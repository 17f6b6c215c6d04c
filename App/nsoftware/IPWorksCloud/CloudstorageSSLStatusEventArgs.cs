using System;

namespace nsoftware.IPWorksCloud {

	/// <summary>
	///   Shows the progress of the secure connection.
	/// </summary>
	/// <remarks>
	///   Shows the progress of the secure connection.
	/// </remarks>
	public class CloudstorageSSLStatusEventArgs : System.EventArgs {
		
		/// <summary>
		/// The message text is set by the component and may be null if it was never assigned.
		/// </summary>
		internal string _Message = null;
		internal string Charset = null;

		/// <summary>
		///   The message from the security layer.
		/// </summary>
		/// <remarks>
		///   The message from the security layer.
		/// </remarks>
		public string Message {
			get {
				return _Message;
			}
		}
	}
}
