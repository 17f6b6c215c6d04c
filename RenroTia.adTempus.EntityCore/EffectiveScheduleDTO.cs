/*
 * Carries an effective-schedule record between tiers and to and from XML, and tracks which of its
 * fields were actually assigned. Each property setter and each read branch raises a matching Set
 * flag, and WriteXml emits an element only for flagged fields, so a partly filled object
 * serializes only what it was given. TryReadXml is called once per element: the base class gets
 * first claim, then this switch, then CustomReadXml. The related NotificationAddress and
 * NotificationGroupMember objects go through ReadRelatedDTO and WriteRelatedDTO rather than plain
 * value helpers.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.Data.OleDb;
using System.Data.SqlClient;

using RenroTia.adTempus.Resources;
using RenroTia.adTempus.Shared;


namespace RenroTia.adTempus.EntityCore
{
	public class EffectiveScheduleDTO : ADTObjectDTO, System.Xml.Serialization.IXmlSerializable
	{
		/// <summary>
		/// The dates are nullable but the times are not, so an unassigned EndTime or StartTime
		/// holds default(DateTime), which is DateTime.MinValue, and only its Set flag tells it
		/// apart from a real value.
		/// </summary>
		private DateTime? m_EndDate;
		public bool EndDateSet;

		private DateTime m_EndTime;
		public bool EndTimeSet;

		private DateTime? m_StartDate;
		public bool StartDateSet;

		private DateTime m_StartTime;
		public bool StartTimeSet;

		private int m_Weekdays;
		public bool WeekdaysSet;

		private EffectiveScheduleType m_ScheduleType;
		public bool ScheduleTypeSet;


		public DateTime? EndDate 
		{
			get { return m_EndDate;}
			// Assigning null still raises EndDateSet, so WriteXml then passes null to
			// XmlUtil.WriteValue instead of skipping the element.
			set { m_EndDate = value; EndDateSet = true; }
		}

		public DateTime EndTime 
		{
			get { return m_EndTime;}
			set { m_EndTime = value; EndTimeSet = true; }
		}

		public DateTime? StartDate 
		{
			get { return m_StartDate;}
			set { m_StartDate = value; StartDateSet = true; }
		}

		public DateTime StartTime 
		{
			get { return m_StartTime;}
			set { m_StartTime = value; StartTimeSet = true; }
		}

		public int Weekdays 
		{
			get { return m_Weekdays;}
			set { m_Weekdays = value; WeekdaysSet = true; }
		}

		public EffectiveScheduleType ScheduleType 
		{
			get { return m_ScheduleType;}
			set { m_ScheduleType = value; ScheduleTypeSet = true; }
		}


		public EffectiveScheduleDTO() 
		{
		}

		public override String ClassKeyName
		{
			get { return "EffectiveSchedule"; }
		}

		/// <summary>
		/// CID is fixed by the type, and these attributes keep it out of XmlSerializer and
		/// data-contract output.
		/// </summary>
		[XmlIgnore]
		[IgnoreDataMember]
		public override ClassID CID
		{
			get
			{
				return ClassID.EffectiveSchedule;
			}
		}


		private NotificationAddressDTO m_NotificationAddress;
		public bool NotificationAddressSet;

		public NotificationAddressDTO NotificationAddress
		{
			get { return m_NotificationAddress; }
			set { m_NotificationAddress = value; NotificationAddressSet = true; }
		}


		private NotificationGroupMemberDTO m_NotificationGroupMember;
		public bool NotificationGroupMemberSet;

		public NotificationGroupMemberDTO NotificationGroupMember
		{
			get { return m_NotificationGroupMember; }
			set { m_NotificationGroupMember = value; NotificationGroupMemberSet = true; }
		}


		/// <summary>
		/// Returns true when the current element was consumed; the base class is asked first, so an
		/// element name it handles never reaches this switch.
		/// </summary>
		protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
		{
			if (base.TryReadXml(context, reader))
				return true;

			switch (reader.LocalName)
			{
				case "EndDate":     
					// Assigns the backing field and raises the flag by hand rather than going
					// through the setter; the current value is passed to XmlUtil.ReadValue along
					// with the reader.
					m_EndDate = XmlUtil.ReadValue(reader, this.EndDate);
					this.EndDateSet = true;
					return true;

				case "EndTime":     
					m_EndTime = XmlUtil.ReadValue(reader, this.EndTime);
					this.EndTimeSet = true;
					return true;

				case "StartDate":     
					m_StartDate = XmlUtil.ReadValue(reader, this.StartDate);
					this.StartDateSet = true;
					return true;

				case "StartTime":     
					m_StartTime = XmlUtil.ReadValue(reader, this.StartTime);
					this.StartTimeSet = true;
					return true;

				case "Weekdays":     
					m_Weekdays = XmlUtil.ReadValue(reader, this.Weekdays);
					this.WeekdaysSet = true;
					return true;

				case "ScheduleType":     
					m_ScheduleType = XmlUtil.ReadValue<EffectiveScheduleType>(reader, this.ScheduleType);
					this.ScheduleTypeSet = true;
					return true;

				case "NotificationAddress":
					// ReadRelatedDTO fills both the field and its Set flag through out parameters,
					// so the flag holds whatever the helper reports rather than being forced to
					// true.
					this.ReadRelatedDTO<NotificationAddressDTO>(context, reader, "NotificationAddress", out m_NotificationAddress, out this.NotificationAddressSet);
					return true;
				case "NotificationGroupMember":
					this.ReadRelatedDTO<NotificationGroupMemberDTO>(context, reader, "NotificationGroupMember", out m_NotificationGroupMember, out this.NotificationGroupMemberSet);
					return true;
				default:
					// Unrecognised names fall through to CustomReadXml, whose result becomes this
					// method's result.
					return this.CustomReadXml(context, reader);
			}
		}


		
		public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
		{
			// An object already written in this context is emitted only as a ref attribute holding
			// its UniqueID, so a shared or cyclic object is not written out twice; the attribute
			// has to come before any child content, as XmlWriter requires.
			if (context.WrittenObjects.Contains(this))
			{
				writer.WriteAttributeString("ref", this.UniqueID.ToString());
				return;
			}

            base.WriteXml(context, writer);
            // After the base class writes its part, a reference-only object stops here with no
            // field elements.
            if (IsReference)
                return;

            // Only assigned fields are emitted; with just StartDate and Weekdays set, the output
            // has those two elements and nothing for the other four values.
            if (this.EndDateSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "EndDate", this.EndDate);
            if (this.EndTimeSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "EndTime", this.EndTime);
            if (this.StartDateSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "StartDate", this.StartDate);
            if (this.StartTimeSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "StartTime", this.StartTime);
            if (this.WeekdaysSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "Weekdays", this.Weekdays);
            if (this.ScheduleTypeSet)
                XmlUtil.WriteValue<EffectiveScheduleType>(writer, this.TargetDTOVersion, "ScheduleType", this.ScheduleType);
            if (this.NotificationAddressSet)
            {
                WriteRelatedDTO(context, writer, "NotificationAddress", this.NotificationAddress);
            }
            if (this.NotificationGroupMemberSet)
            {
                WriteRelatedDTO(context, writer, "NotificationGroupMember", this.NotificationGroupMember);
            }
            // CustomWriteXml runs last, so anything it writes follows all of the generated
            // elements.
            this.CustomWriteXml(context, writer);
        }
	}
}
