/*
 * Describes one membership of a recipient in a notification group, with its own enablement,
 * severity filter and schedule settings, and converts it to and from XML. Setters raise a matching
 * public Set flag, TryReadXml raises the same flags while reading, and WriteXml emits only flagged
 * values. Group and Recipient are related objects handled through ReadRelatedDTO and
 * WriteRelatedDTO, and Schedules goes through the collection helpers. Group points to a
 * NotificationGroupDTO whose Members list can hold this entry, so writing depends on the
 * WrittenObjects check to emit a repeat visit as a ref attribute.
 */
using System;
using System.Xml.Serialization;
using System.Xml.Schema;
using RenroTia.adTempus.Shared;
using RenroTia.adTempus.Resources;

namespace RenroTia.adTempus.EntityCore
{	
	public class NotificationGroupMemberDTO : ADTObjectDTO, IXmlSerializable
	{
		/// <summary>
		/// Each backing field pairs with a setter-raised flag, and WriteXml checks the flag rather
		/// than the value. So an assigned false or 0 is written, while a never-assigned field is
		/// omitted.
		/// </summary>
		bool m_Enabled;
		/// <summary>
		/// Enabled
		/// </summary>
		public bool Enabled
		{
			get { return m_Enabled; }
			set
			{
				m_Enabled = value;
				EnabledSet = true;
			}
		}
		/// <summary>
		/// This is a public field, so it can be cleared to leave Enabled out of the output without
		/// touching the value.
		/// </summary>
		public bool EnabledSet = false;
		int m_UseForSeverity;
		/// <summary>
		/// Use For Severity
		/// </summary>
		public int UseForSeverity
		{
			get { return m_UseForSeverity; }
			set
			{
				m_UseForSeverity = value;
				UseForSeveritySet = true;
			}
		}
		public bool UseForSeveritySet = false;
		ComparisonOperator m_UseForSeverityComparison;
		/// <summary>
		/// Use For Severity Comparison
		/// </summary>
		public ComparisonOperator UseForSeverityComparison
		{
			get { return m_UseForSeverityComparison; }
			set
			{
				m_UseForSeverityComparison = value;
				UseForSeverityComparisonSet = true;
			}
		}
		public bool UseForSeverityComparisonSet = false;
		bool m_UseSchedules;
		/// <summary>
		/// Use Schedules
		/// </summary>
		public bool UseSchedules
		{
			get { return m_UseSchedules; }
			set
			{
				m_UseSchedules = value;
				UseSchedulesSet = true;
			}
		}
		public bool UseSchedulesSet = false;
		int m_ScheduleOverrideSeverity;
		/// <summary>
		/// Schedule Override Severity
		/// </summary>
		public int ScheduleOverrideSeverity
		{
			get { return m_ScheduleOverrideSeverity; }
			set
			{
				m_ScheduleOverrideSeverity = value;
				ScheduleOverrideSeveritySet = true;
			}
		}
		public bool ScheduleOverrideSeveritySet = false;
		ComparisonOperator m_ScheduleOverrideComparison;
		/// <summary>
		/// Schedule Override Comparison
		/// </summary>
		public ComparisonOperator ScheduleOverrideComparison
		{
			get { return m_ScheduleOverrideComparison; }
			set
			{
				m_ScheduleOverrideComparison = value;
				ScheduleOverrideComparisonSet = true;
			}
		}
		public bool ScheduleOverrideComparisonSet = false;


		public NotificationGroupMemberDTO() : base()
		{
		}
		
		
		public override string ClassKeyName { get { return "NotificationGroupMember"; } }

		[System.Xml.Serialization.XmlIgnore()]
		[System.Runtime.Serialization.IgnoreDataMember()]
		public override ClassID CID { get { return ClassID.NotificationGroupMember; } }

		/// <summary>
		/// Reading Schedules while it is null creates an empty collection and raises SchedulesSet,
		/// so a mere read causes an empty Schedules element on the next write. Assigning null also
		/// raises the flag, and WriteXml's read of the property then swaps in an empty collection.
		/// </summary>
		public DTOCollection<EffectiveScheduleDTO> Schedules
		{
			get { 
				if (m_Schedules == null)
				{
					m_Schedules = new DTOCollection<EffectiveScheduleDTO>();
					SchedulesSet = true;
				}
				return m_Schedules; 
			}
			set 
			{ 
				m_Schedules = value;
				SchedulesSet = true;
			}
		}
		DTOCollection<EffectiveScheduleDTO> m_Schedules;
		public bool SchedulesSet = false;

		public NotificationGroupDTO Group
		{
			get { return m_Group; }
			set 
			{ 
				m_Group = value;
				GroupSet = true;
			}
		}
		NotificationGroupDTO m_Group;
		public bool GroupSet = false;

		/// <summary>
		/// This is typed as the abstract NotificationRecipientDTO, so it can refer to a
		/// NotificationIndividualDTO or a NotificationGroupDTO.
		/// </summary>
		public NotificationRecipientDTO Recipient
		{
			get { return m_Recipient; }
			set 
			{ 
				m_Recipient = value;
				RecipientSet = true;
			}
		}
		NotificationRecipientDTO m_Recipient;
		public bool RecipientSet = false;
	
		/// <summary>
		/// Elements the base class consumes never reach this switch. Each scalar case writes the
		/// backing field directly and raises its flag to match what the setter would do.
		/// </summary>
		protected override bool TryReadXml(DTOSerializationContext context, System.Xml.XmlReader reader)
        {
            if (base.TryReadXml(context, reader))
                return true;

            switch (reader.LocalName)
            {
				case "Enabled":
					m_Enabled = XmlUtil.ReadValue(reader, this.Enabled);
					EnabledSet = true;
					return true;
				case "UseForSeverity":
					m_UseForSeverity = XmlUtil.ReadValue(reader, this.UseForSeverity);
					UseForSeveritySet = true;
					return true;
				case "UseForSeverityComparison":
					m_UseForSeverityComparison = XmlUtil.ReadValue<ComparisonOperator>(reader, this.UseForSeverityComparison);
					UseForSeverityComparisonSet = true;
					return true;
				case "UseSchedules":
					m_UseSchedules = XmlUtil.ReadValue(reader, this.UseSchedules);
					UseSchedulesSet = true;
					return true;
				case "ScheduleOverrideSeverity":
					m_ScheduleOverrideSeverity = XmlUtil.ReadValue(reader, this.ScheduleOverrideSeverity);
					ScheduleOverrideSeveritySet = true;
					return true;
				case "ScheduleOverrideComparison":
					m_ScheduleOverrideComparison = XmlUtil.ReadValue<ComparisonOperator>(reader, this.ScheduleOverrideComparison);
					ScheduleOverrideComparisonSet = true;
					return true;
				case "Group":
					// The out arguments make ReadRelatedDTO assign both the field and its flag, so
					// no separate flag line is needed.
					this.ReadRelatedDTO(context, reader, "Group", out this.m_Group, out this.GroupSet);
					return true;
				case "Recipient":
					this.ReadRelatedDTO(context, reader, "Recipient", out this.m_Recipient, out this.RecipientSet);
					return true;
				case "Schedules":
					this.ReadRelatedCollection(context, reader, "Schedules", out this.m_Schedules, out this.SchedulesSet);
					return true;
                default:
                    return CustomReadXml(context, reader);
            }
        }
 
        public override void WriteXml(DTOSerializationContext context, System.Xml.XmlWriter writer)
        {
            // If this object is already in WrittenObjects for this context, only a ref attribute
            // with its UniqueID is written. This happens, for example, when the member is reached
            // again through its group's Members list.
            if (context.WrittenObjects.Contains(this))
                writer.WriteAttributeString("ref", UniqueID.ToString());
            else
            {
                base.WriteXml(context, writer);

                // A reference object stops after the base content and writes none of the member
                // values.
                if (IsReference)
                    return;

				if (this.EnabledSet)
					XmlUtil.WriteValue(writer, TargetDTOVersion, "Enabled", this.Enabled);
				if (this.UseForSeveritySet)
					XmlUtil.WriteValue(writer, TargetDTOVersion, "UseForSeverity", this.UseForSeverity);
				if (this.UseForSeverityComparisonSet)
					XmlUtil.WriteValue(writer, TargetDTOVersion, "UseForSeverityComparison", this.UseForSeverityComparison);
				if (this.UseSchedulesSet)
					XmlUtil.WriteValue(writer, TargetDTOVersion, "UseSchedules", this.UseSchedules);
				if (this.ScheduleOverrideSeveritySet)
					XmlUtil.WriteValue(writer, TargetDTOVersion, "ScheduleOverrideSeverity", this.ScheduleOverrideSeverity);
				if (this.ScheduleOverrideComparisonSet)
					XmlUtil.WriteValue(writer, TargetDTOVersion, "ScheduleOverrideComparison", this.ScheduleOverrideComparison);

				if(this.GroupSet)
					WriteRelatedDTO(context, writer, "Group", Group);
				if(this.RecipientSet)
					WriteRelatedDTO(context, writer, "Recipient", Recipient);
				if(this.SchedulesSet)
					this.WriteRelatedCollection(context, writer, "Schedules", this.Schedules);
            
                CustomWriteXml(context, writer);
            }
        }
	}
}
