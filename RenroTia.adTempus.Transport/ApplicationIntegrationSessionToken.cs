/*
 * Serializable pair of an instance GUID and an auth token string, both set by the single
 * constructor and still writable afterwards.
 */
using System;
using System.Runtime.Serialization;

namespace RenroTia.adTempus.Transport
{
	[DataContract]
	public sealed class ApplicationIntegrationSessionToken
	{
		public ApplicationIntegrationSessionToken(Guid instance, string token)
		{
			InstanceID = instance;
			AuthToken = token;
		}

		[DataMember]
		public Guid InstanceID { get; set; }

		[DataMember]
		public string AuthToken { get; set; }
	}
}
