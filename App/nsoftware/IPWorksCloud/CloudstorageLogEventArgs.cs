using System;

namespace nsoftware.IPWorksCloud {

	/// <summary>
	///   Fires once for each log message.
	/// </summary>
	/// <remarks>
	///   Fires once for each log message.
	/// </remarks>
	public class CloudstorageLogEventArgs : System.EventArgs {
		
		/// <summary>
		/// The documented range for this value is 0 to 3, but nothing here enforces it.
		/// </summary>
		internal int _LogLevel = 0;
		internal string _Message = null;
		internal string _LogType = null;
		internal string Charset = null;

		/// <summary>
		///   The verbosity level of the message.
		/// </summary>
		/// <remarks>
		///   The verbosity level of the message. Possible values are 0-3, with 3 being the most verbose, and 0 being no logging.
		/// </remarks>
		public int LogLevel {
			get {
				return _LogLevel;
			}
		}

		
		/// <summary>
		///   The log message, including headers and bodies of requests and responses.
		/// </summary>
		/// <remarks>
		///   The log message, including headers and bodies of requests and responses.
		/// </remarks>
		public string Message {
			get {
				return _Message;
			}
		}

		
		/// <summary>
		///   The type of log message.
		/// </summary>
		/// <remarks>
		///   The type of log message.
		/// </remarks>
		public string LogType {
			get {
				return _LogType;
			}
		}
	}
}
