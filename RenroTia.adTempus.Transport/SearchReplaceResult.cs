/*
 * Data contracts for search and replace. SearchReplaceResult names a primary object and lists
 * SearchReplaceMatch entries, each giving the location and field, the found and replacement text,
 * and whether the text was replaced.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.Transport
{
	[DataContract]
	public sealed class SearchReplaceResult
	{
		/// <summary>
		/// For objects built in code, Matches and Messages start empty while the primary object
		/// fields stay unset.
		/// </summary>
		public SearchReplaceResult()
		{
			this.Messages = new MessageCollection();
			this.Matches = new List<SearchReplaceMatch>();
		}

		[DataMember]
		public OID			PrimaryObjectOID;

		[DataMember]
		public string		PrimaryObjectDescription;

		[DataMember]
		public List<SearchReplaceMatch>	Matches;

		[DataMember]
		public MessageCollection Messages;
	}

	[DataContract]
	public sealed class SearchReplaceMatch
	{
		[DataMember]
		public OID		SecondaryObjectOID;

		[DataMember]
		public string	FindLocation;

		[DataMember]
		public string	FieldName;

		[DataMember]
		public string	FieldDisplayName;
		
		[DataMember]
		public string	FoundText;

		[DataMember]
		public bool		TextReplaced;

		[DataMember]
		public string	ReplacementText;
	}
}
