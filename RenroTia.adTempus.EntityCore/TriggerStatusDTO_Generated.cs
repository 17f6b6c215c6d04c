/*
 * Carries a trigger's status fields and an optional related Trigger between objects and XML. Every
 * property setter, and every matched element in TryReadXml, raises a public Set flag. WriteXml
 * writes base content and then only the flagged members. It stops early for objects already
 * written or marked as references. Elements that neither the base nor this switch claims fall
 * through to CustomReadXml.
 */
using System.Xml;
using RenroTia.adTempus.Shared;


namespace RenroTia.adTempus.EntityCore
{
    public partial class TriggerStatusDTO: ADTObjectDTO, System.Xml.Serialization.IXmlSerializable
    {
    
    /// <summary>
    /// Each field is paired with a public Set flag that records assignment apart from the value,
    /// since defaults such as null or an enum's zero value cannot show whether anything was set.
    /// </summary>
    private System.Guid m_TriggerOID;
			public bool TriggerOIDSet;
		private TriggerState m_TriggerStatus;
			public bool TriggerStatusSet;
		private string m_TriggerDescription;
			public bool TriggerDescriptionSet;
		private string m_AdditionalInformation;
			public bool AdditionalInformationSet;
		private string m_SubIdentifier;
			public bool SubIdentifierSet;
		#region Getters And Setters
            public System.Guid TriggerOID
            {
                get { return m_TriggerOID; }
                set { m_TriggerOID = value; TriggerOIDSet = true; }
            }
            public TriggerState TriggerStatus
            {
                get { return m_TriggerStatus; }
                set { m_TriggerStatus = value; TriggerStatusSet = true; }
            }
            public string TriggerDescription
            {
                get { return m_TriggerDescription; }
                set { m_TriggerDescription = value; TriggerDescriptionSet = true; }
            }
            public string AdditionalInformation
            {
                get { return m_AdditionalInformation; }
                set { m_AdditionalInformation = value; AdditionalInformationSet = true; }
            }
            public string SubIdentifier
            {
                get { return m_SubIdentifier; }
                set { m_SubIdentifier = value; SubIdentifierSet = true; }
            }
		#endregion
        
        /// <summary>
        /// The Trigger field and its flag are used by the property in the other partial and by the
        /// related-DTO read and write below.
        /// </summary>
        private TriggerDTO m_Trigger;
        public bool TriggerSet;

		public TriggerStatusDTO()
		{
		}
        [System.Runtime.Serialization.IgnoreDataMember]
        [System.Xml.Serialization.XmlIgnore]
       public override ClassID CID
            {
            get
            {
                return ClassID.TriggerStatus;
            }
        }
        		#region XmlSerializable
		override protected bool TryReadXml(DTOSerializationContext context, XmlReader reader)
		{
			// The base class reads its own elements first; only unclaimed ones reach the switch.
			if (base.TryReadXml(context, reader))
			{
				return true;
			}
			switch(reader.LocalName)
			{
				                case "TriggerOID":
                    // Each case stores straight into the field, bypassing the setter, so it raises
                    // the flag itself.
                    m_TriggerOID = XmlUtil.ReadValue(reader, TriggerOID);
                    TriggerOIDSet = true;
                    return true;
    				                case "TriggerStatus":
                    m_TriggerStatus = XmlUtil.ReadValue<TriggerState>(reader, TriggerStatus);
                    TriggerStatusSet = true;
                    return true;
    				                case "TriggerDescription":
                    m_TriggerDescription = XmlUtil.ReadValue(reader, TriggerDescription);
                    TriggerDescriptionSet = true;
                    return true;
    				                case "AdditionalInformation":
                    m_AdditionalInformation = XmlUtil.ReadValue(reader, AdditionalInformation);
                    AdditionalInformationSet = true;
                    return true;
    				                case "SubIdentifier":
                    m_SubIdentifier = XmlUtil.ReadValue(reader, SubIdentifier);
                    SubIdentifierSet = true;
                    return true;
    				                case "Trigger":
                    // ReadRelatedDTO fills both m_Trigger and TriggerSet through out parameters.
                    this.ReadRelatedDTO<TriggerDTO>(context, reader, "Trigger", out m_Trigger, out TriggerSet);
                    return true;
    				default:
					return CustomReadXml(context, reader);
			}
		}
		override public void WriteXml(DTOSerializationContext context, XmlWriter writer)
		{
			// Already-written objects emit only a ref attribute with their UniqueID.
			if(context.WrittenObjects.Contains(this))
			{
				writer.WriteAttributeString("ref", this.UniqueID.ToString());
				return;
			}
			base.WriteXml(context, writer);
			// References written by the base carry no members of their own.
			if(IsReference)
			{
				return;
			}
			// The flag, not the value, decides: setting TriggerDescription to null still writes it
			// through WriteValue, while a string that was never assigned is skipped.
			if (TriggerOIDSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "TriggerOID", TriggerOID);
			}
			if (TriggerStatusSet)
			{
				XmlUtil.WriteValue<TriggerState>(writer, TargetDTOVersion, "TriggerStatus", TriggerStatus);
			}
			if (TriggerDescriptionSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "TriggerDescription", TriggerDescription);
			}
			if (AdditionalInformationSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "AdditionalInformation", AdditionalInformation);
			}
			if (SubIdentifierSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "SubIdentifier", SubIdentifier);
			}
			if (TriggerSet)
			{
                WriteRelatedDTO(context, writer, "Trigger", this.Trigger);
			}
			// CustomWriteXml runs after all generated members.
			CustomWriteXml(context, writer);
		}
		#endregion
        
        
    }
}
