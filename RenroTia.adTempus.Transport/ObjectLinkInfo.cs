/*
 * Data contract for a typed link between two objects, each given by OID and computer name, with an
 * inherited flag, a description and value equality.
 */
using System.Runtime.Serialization;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.Transport
{
	[DataContract]
	public class ObjectLinkInfo
	{
		public ObjectLinkInfo()
		{
			this.IsInherited = false;
		}

		[DataMember]
		public ObjectLinkType LinkType { get; set; }

		[DataMember]
		public OID ObjectAOID { get; set; }

		[DataMember]
		public string ObjectAComputer { get; set; }

		[DataMember]
		public OID ObjectBOID { get; set; }

		[DataMember]
		public string ObjectBComputer { get; set; }

		[DataMember]
		public bool IsInherited { get; set; }

		[DataMember]
		public string LinkDescription { get; set; }

		/// <summary>
		/// Hashes only the two OIDs and the link type. Objects that Equals treats as equal share
		/// these values, so the hash stays consistent; links that differ only in computer or
		/// inheritance collide but remain unequal.
		/// </summary>
		public override int GetHashCode() {
			return (this.ObjectAOID.ToLongString() + this.ObjectBOID.ToLongString() + LinkType.ToString()).GetHashCode();
		}

		/// <summary>
		/// Every member except LinkDescription is compared, and computer names are compared
		/// ordinally and case-sensitively.
		/// </summary>
		public override bool Equals(object obj)
		{
			ObjectLinkInfo	other = obj as ObjectLinkInfo;
			if (other == null)
				return false;
			if (this.LinkType != other.LinkType)
				return false;
			if (!object.Equals(this.ObjectAOID, other.ObjectAOID))
				return false;
			if (!object.Equals(this.ObjectBOID, other.ObjectBOID))
				return false;
			if (!string.Equals(this.ObjectAComputer, other.ObjectAComputer))
				return false;
			if (!string.Equals(this.ObjectBComputer, other.ObjectBComputer))
				return false;
			return (other.IsInherited == this.IsInherited);
		}
	}
}
