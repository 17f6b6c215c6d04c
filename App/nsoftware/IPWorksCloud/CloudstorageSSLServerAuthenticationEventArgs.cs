using System;

namespace nsoftware.IPWorksCloud {

	/// <summary>
	///   Fires when the SSL/TLS certificate chain for the remote host is being validated.
	/// </summary>
	/// <remarks>
	///   Fires when the SSL/TLS certificate chain for the remote host is being validated.
	/// </remarks>
	public class CloudstorageSSLServerAuthenticationEventArgs : System.EventArgs {
		
		internal byte[] _CertEncodedB = null;
		internal string _CertSubject = null;
		internal string _CertIssuer = null;
		internal string _Status = null;
		/// <summary>
		/// Accept starts out false; it is the only value here that a handler can write back to the
		/// component.
		/// </summary>
		internal bool _Accept = false;
		/// <summary>
		/// Charset is read only when CertEncoded converts the raw certificate bytes into a string.
		/// </summary>
		internal string Charset = null;

		/// <summary>
		///   The encoded chain certificate that is being validated by the component.
		/// </summary>
		/// <remarks>
		///   The encoded chain certificate that is being validated by the component. Can be PEM or base64-encoded DER encoded certificate.
		/// </remarks>
		public byte[] CertEncodedB {
			get {
				return _CertEncodedB;
			}
		}
		/// <summary>
		/// CertEncoded decodes the bytes again on every read; CertEncodedB returns the stored array
		/// itself.
		/// </summary>
		public string CertEncoded {
			get { return App.Uploads.StringDecoder.Decode(CertEncodedB, Charset); }
		}
		
		/// <summary>
		///   The subject of the certificate being validated.
		/// </summary>
		/// <remarks>
		///   The subject of the certificate being validated.
		/// </remarks>
		public string CertSubject {
			get {
				return _CertSubject;
			}
		}

		
		/// <summary>
		///   The issuer of the certificate being validated.
		/// </summary>
		/// <remarks>
		///   The issuer of the certificate being validated.
		/// </remarks>
		public string CertIssuer {
			get {
				return _CertIssuer;
			}
		}

		
		/// <summary>
		///   The status message describing the validity of the certificate.
		/// </summary>
		/// <remarks>
		///   The status message describing the validity of the certificate.
		/// </remarks>
		public string Status {
			get {
				return _Status;
			}
		}

		
		/// <summary>
		///   Set this parameter to true to force the certificate to be accepted.
		/// </summary>
		/// <remarks>
		///   Set this parameter to true to force the certificate to be accepted.
		/// </remarks>
		public bool Accept {
			set {
				_Accept = value;
			}
			get {
				return _Accept;
			}
		}
	}
}
