/*
 * Holds one notification address as a data transfer object and converts it to and from XML,
 * sending only the values that have been explicitly assigned. Every property setter stores its
 * value and raises a matching public Set flag. TryReadXml raises the same flags as it reads
 * elements, and WriteXml emits an element only where the flag is true. Related objects go through
 * ReadRelatedDTO and WriteRelatedDTO, and the schedule list goes through ReadRelatedCollection and
 * WriteRelatedCollection, after the scalar values. Any element the switch does not match is passed
 * to CustomReadXml, and CustomWriteXml runs last on output.
 */
using System;
using System.Xml.Serialization;
using System.Xml.Schema;
using RenroTia.adTempus.Shared;
using RenroTia.adTempus.Resources;

namespace RenroTia.adTempus.EntityCore
{	
	public class NotificationAddressDTO : ADTObjectDTO, IXmlSerializable
	{
		/// <summary>
		/// Each value below follows one pattern: a private backing field, a property whose setter
		/// also raises a public flag, and that flag. The flag, not the value, decides whether
		/// WriteXml emits the element. So an assigned default such as false or 0 is still written,
		/// while a value never assigned is left out.
		/// </summary>
		string m_RecipientAddress;
		/// <summary>
		/// Recipient Address
		/// </summary>
		public string RecipientAddress
		{
			get { return m_RecipientAddress; }
			set 
			{
				m_RecipientAddress = value;
				RecipientAddressSet = true;
			}
		}
		/// <summary>
		/// This is a public field rather than a property, so callers can clear it to drop
		/// RecipientAddress from the next WriteXml without changing the stored value.
		/// </summary>
		public bool RecipientAddressSet = false;
		NotificationAddressType m_AddressType;
		/// <summary>
		/// Address Type
		/// </summary>
		public NotificationAddressType AddressType
		{
			get { return m_AddressType; }
			set
			{
				m_AddressType = value;
				AddressTypeSet = true;
			}
		}
		public bool AddressTypeSet = false;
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
		public bool EnabledSet = false;
		/// <summary>
		/// This value is nullable, so the flag is what tells apart a length explicitly set to null,
		/// which WriteXml still emits, from one never assigned, which it omits.
		/// </summary>
		int? m_MaximumMessageLength;
		/// <summary>
		/// Maximum Message Length
		/// </summary>
		public int? MaximumMessageLength
		{
			get { return m_MaximumMessageLength; }
			set
			{
				m_MaximumMessageLength = value;
				MaximumMessageLengthSet = true;
			}
		}
		public bool MaximumMessageLengthSet = false;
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
		int m_SendOptions;
		/// <summary>
		/// Send Options
		/// </summary>
		public int SendOptions
		{
			get { return m_SendOptions; }
			set
			{
				m_SendOptions = value;
				SendOptionsSet = true;
			}
		}
		public bool SendOptionsSet = false;


		public NotificationAddressDTO() : base()
		{
		}
		
		
		public override string ClassKeyName { get { return "NotificationAddress"; } }

		/// <summary>
		/// CID depends only on the class, so it is hidden from XmlSerializer and from data contract
		/// serialization and is not data to round-trip.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore()]
		[System.Runtime.Serialization.IgnoreDataMember()]
		public override ClassID CID { get { return ClassID.NotificationAddress; } }

		/// <summary>
		/// Reading this property on a fresh object creates an empty collection and raises
		/// EffectiveSchedulesSet. Even a plain read, such as checking Count, therefore makes the
		/// next WriteXml include an empty EffectiveSchedules element. Assigning null also raises
		/// the flag; WriteXml then reads the property, which replaces the null with a new empty
		/// collection.
		/// </summary>
		public DTOCollection<EffectiveScheduleDTO> EffectiveSchedules
		{
			get { 
				if (m_EffectiveSchedules == null)
				{
					m_EffectiveSchedules = new DTOCollection<EffectiveScheduleDTO>();
					EffectiveSchedulesSet = true;
				}
				return m_EffectiveSchedules; 
			}
			set 
			{ 
				m_EffectiveSchedules = value;
				EffectiveSchedulesSet = true;
			}
		}
		DTOCollection<EffectiveScheduleDTO> m_EffectiveSchedules;
		public bool EffectiveSchedulesSet = false;

		public MessagingServiceProviderDTO ServiceProvider
		{
			get { return m_ServiceProvider; }
			set 
			{ 
				m_ServiceProvider = value;
				ServiceProviderSet = true;
			}
		}
		MessagingServiceProviderDTO m_ServiceProvider;
		public bool ServiceProviderSet = false;

		public NotificationIndividualDTO NotificationIndividual
		{
			get { return m_NotificationIndividual; }
			set 
			{ 
				m_NotificationIndividual = value;
				NotificationIndividualSet = true;
			}
		}
		NotificationIndividualDTO m_NotificationIndividual;
		public bool NotificationIndividualSet = false;
	
		/// <summary>
		/// The base class gets each element first, and only names it does not consume reach the
		/// switch. Because matching is by local name, the order of elements in the input does not
		/// matter.
		/// </summary>
		protected override bool TryReadXml(DTOSerializationContext context, System.Xml.XmlReader reader)
		{
			if (base.TryReadXml(context, reader))
				return true;
		
			switch (reader.LocalName)
			{
				case "RecipientAddress":
					// Values are stored into the backing fields directly, so each case raises its
					// flag itself and leaves the object in the same state the setter would.
					m_RecipientAddress = XmlUtil.ReadValue(reader, this.RecipientAddress);
					RecipientAddressSet = true;
					return true;
				case "AddressType":
					m_AddressType = XmlUtil.ReadValue<NotificationAddressType>(reader, this.AddressType);
					AddressTypeSet = true;
					return true;
				case "Enabled":
					m_Enabled = XmlUtil.ReadValue(reader, this.Enabled);
					EnabledSet = true;
					return true;
				case "MaximumMessageLength":
					m_MaximumMessageLength = XmlUtil.ReadValue(reader, this.MaximumMessageLength);
					MaximumMessageLengthSet = true;
					return true;
				case "UseForSeverityComparison":
					m_UseForSeverityComparison = XmlUtil.ReadValue<ComparisonOperator>(reader, this.UseForSeverityComparison);
					UseForSeverityComparisonSet = true;
					return true;
				case "UseForSeverity":
					m_UseForSeverity = XmlUtil.ReadValue(reader, this.UseForSeverity);
					UseForSeveritySet = true;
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
				case "SendOptions":
					m_SendOptions = XmlUtil.ReadValue(reader, this.SendOptions);
					SendOptionsSet = true;
					return true;
				case "ServiceProvider":
					// The backing field and its flag are passed as out arguments, so
					// ReadRelatedDTO must assign both before returning and decides the flag
					// itself. That is why no separate flag line follows, unlike the scalar cases.
					this.ReadRelatedDTO(context, reader, "ServiceProvider", out this.m_ServiceProvider, out this.ServiceProviderSet);
					return true;
				case "NotificationIndividual":
					this.ReadRelatedDTO(context, reader, "NotificationIndividual", out this.m_NotificationIndividual, out this.NotificationIndividualSet);
					return true;
				case "EffectiveSchedules":
					this.ReadRelatedCollection(context, reader, "EffectiveSchedules", out this.m_EffectiveSchedules, out this.EffectiveSchedulesSet);
					return true;
				default:
					return CustomReadXml(context, reader);
			}
		}

		public override void WriteXml(DTOSerializationContext context, System.Xml.XmlWriter writer)
		{
			// Once this object is in the context's WrittenObjects, a later write in the same
			// context emits only a ref attribute with its UniqueID instead of the full content.
			// This keeps shared or repeated objects from being written out more than once.
			if (context.WrittenObjects.Contains(this))
				writer.WriteAttributeString("ref", UniqueID.ToString());
			else
			{
				base.WriteXml(context, writer);
				
				// When IsReference is true, only what base.WriteXml produced is kept and none of
				// this class's values follow.
				if (IsReference)
					return;

				// Scalars are written first, then related objects, then the schedule collection,
				// then custom content. Each is guarded by its flag, so unassigned values stay out
				// of the output.
				if (this.RecipientAddressSet)
					XmlUtil.WriteValue(writer, TargetDTOVersion, "RecipientAddress", this.RecipientAddress);
				if (this.AddressTypeSet)
					XmlUtil.WriteValue(writer, TargetDTOVersion, "AddressType", this.AddressType);
				if (this.EnabledSet)
					XmlUtil.WriteValue(writer, TargetDTOVersion, "Enabled", this.Enabled);
				if (this.MaximumMessageLengthSet)
					XmlUtil.WriteValue(writer, TargetDTOVersion, "MaximumMessageLength", this.MaximumMessageLength);
				if (this.UseForSeverityComparisonSet)
					XmlUtil.WriteValue(writer, TargetDTOVersion, "UseForSeverityComparison", this.UseForSeverityComparison);
				if (this.UseForSeveritySet)
					XmlUtil.WriteValue(writer, TargetDTOVersion, "UseForSeverity", this.UseForSeverity);
				if (this.UseSchedulesSet)
					XmlUtil.WriteValue(writer, TargetDTOVersion, "UseSchedules", this.UseSchedules);
				if (this.ScheduleOverrideSeveritySet)
					XmlUtil.WriteValue(writer, TargetDTOVersion, "ScheduleOverrideSeverity", this.ScheduleOverrideSeverity);
				if (this.ScheduleOverrideComparisonSet)
					XmlUtil.WriteValue(writer, TargetDTOVersion, "ScheduleOverrideComparison", this.ScheduleOverrideComparison);
				if (this.SendOptionsSet)
					XmlUtil.WriteValue(writer, TargetDTOVersion, "SendOptions", this.SendOptions);

				if(this.ServiceProviderSet)
					WriteRelatedDTO(context, writer, "ServiceProvider", ServiceProvider);
				if(this.NotificationIndividualSet)
					WriteRelatedDTO(context, writer, "NotificationIndividual", NotificationIndividual);
				if(this.EffectiveSchedulesSet)
					this.WriteRelatedCollection(context, writer, "EffectiveSchedules", this.EffectiveSchedules);
			
				// This runs after all the generated content, so custom content always comes last.
				CustomWriteXml(context, writer);
			}
		}
	}
}
