/*
 * Data contract that carries one session's checkpoint, job and step identifiers and job variables
 * as a single serializable object.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.Transport
{
	[DataContract]
	public sealed class ApplicationIntegrationSessionProperties
	{
		[DataMember]
		public string Checkpoint { get; set; }

		[DataMember]
		public OID JobInstanceOID { get; set; }

		[DataMember]
		public OID JobOID { get; set; }

		[DataMember]
		public int? JobInstanceID { get; set; }

		[DataMember]
		public OID StepOID { get; set; }

		[DataMember]
		public OID StepInstanceOID { get; set; }

		[DataMember]
		public int? StepNumber { get; set; }

		/// <summary>
		/// Nothing here creates this dictionary, so it stays null until a caller or the serializer
		/// assigns one.
		/// </summary>
		[DataMember]
		public Dictionary<string, string> JobVariables { get; set; }
	}
}
