/*
 * Data contracts that return the results of a reference search. FindReferenceResults holds the
 * FoundReference entries, a count of further references, related objects, messages and a saved
 * flag. Each FoundReference names its top-level and referencing objects and records whether they
 * can be modified and whether replacement succeeded.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;
using RenroTia.adTempus.EntityCore;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.Transport
{
	[DataContract]
	public class FindReferenceResults {
		/// <summary>
		/// These defaults apply only to objects built in code, because DataContractSerializer does
		/// not run constructors when it deserializes.
		/// </summary>
		public FindReferenceResults() {
			this.ChangesSaved = false;
			Messages = new MessageCollection();
			References = new List<FoundReference>();
			AdditionalReferenceCount = 0;
		}
		[DataMember]
		public List<FoundReference>			References;
		[DataMember]
		public int							AdditionalReferenceCount;
		/// <summary>
		/// Objects gets no default and stays null unless it is assigned.
		/// </summary>
		[DataMember]
		public DTOCollection<ADTObjectDTO>	Objects;
		[DataMember]
		public MessageCollection			Messages;
		[DataMember]
		public bool							ChangesSaved;
	}

	[DataContract]
	public class FoundReference {
		public FoundReference() {
			this.ReplacementSucceeded = false;
			this.CanModify = false;
		}
		[DataMember]
		public OID				TopLevelObjectOID;
		[DataMember]
		public OID				ReferencingObjectOID;
		[DataMember]
		public string			ReferenceDescription;
		[DataMember]
		public string			TopLevelObjectDescription;
		[DataMember]
		public bool				ReplacementSucceeded;
		[DataMember]
		public bool				CanModify;
		/// <summary>
		/// Unlike FindReferenceResults.Messages, this field has no default and starts null.
		/// </summary>
		[DataMember]
		public MessageCollection Messages;
	}
}
