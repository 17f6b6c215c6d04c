/*
 * Holds the subject, message, sender, header and option fields of a notification action, plus two
 * collections, and moves them to and from XML. The scalar properties follow the Set-flag pattern:
 * the base class reads each element first, unknown names go to CustomReadXml, and only flagged
 * properties are written. The attachment and recipient collections differ in two ways. Their
 * getters create an empty collection on first access and raise the flag, and they are read and
 * written through the related-collection helpers rather than XmlUtil.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using System.Runtime.Serialization;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
	public partial class NotificationActionDTO : ResponseActionDTO, IXmlSerializable
	{
		#region properties
		private String m_NotificationSubject;
		public Boolean NotificationSubjectSet = false;
		
		private String m_NotificationMessage;
		public Boolean NotificationMessageSet = false;

		/// <summary>
		/// Unassigned Severity reads as 0, and only SeveritySet shows whether 0 was actually
		/// chosen.
		/// </summary>
		private Int32 m_Severity;
		public Boolean SeveritySet = false;

		private NotificationTaskOptions m_Options;
		public Boolean OptionsSet = false;

		private Boolean m_SendConsoleOutput;
		public Boolean SendConsoleOutputSet = false;

		private String m_FromName;
		public Boolean FromNameSet = false;

		private String m_FromAddress;
		public Boolean FromAddressSet = false;

		private String m_AdditionalHeaders;
		public Boolean AdditionalHeadersSet = false;

		private MessageAddressMode m_MessageAddressMode;
		public Boolean MessageAddressModeSet = false;
		
		public String NotificationSubject
		{
			get 
			{
				return m_NotificationSubject;
			}
			set
			{
				m_NotificationSubject = value;
				NotificationSubjectSet = true;
			}
		}

		public String NotificationMessage
		{
			get 
			{
				return m_NotificationMessage;
			}
			set
			{
				m_NotificationMessage = value;
				NotificationMessageSet = true;
			}
		}


		public Int32 Severity
		{
			get 
			{
				return m_Severity;
			}
			set
			{
				m_Severity = value;
				SeveritySet = true;
			}
		}


		public NotificationTaskOptions Options
		{
			get 
			{
				return m_Options;
			}
			set
			{
				m_Options = value;
				OptionsSet = true;
			}
		}


		public Boolean SendConsoleOutput
		{
			get 
			{
				return m_SendConsoleOutput;
			}
			set
			{
				m_SendConsoleOutput = value;
				SendConsoleOutputSet = true;
			}
		}


		public String FromName
		{
			get 
			{
				return m_FromName;
			}
			set
			{
				m_FromName = value;
				FromNameSet = true;
			}
		}


		public String FromAddress
		{
			get 
			{
				return m_FromAddress;
			}
			set
			{
				m_FromAddress = value;
				FromAddressSet = true;
			}
		}


		public String AdditionalHeaders
		{
			get 
			{
				return m_AdditionalHeaders;
			}
			set
			{
				m_AdditionalHeaders = value;
				AdditionalHeadersSet = true;
			}
		}


		public MessageAddressMode MessageAddressMode
		{
			get 
			{
				return m_MessageAddressMode;
			}
			set
			{
				m_MessageAddressMode = value;
				MessageAddressModeSet = true;
			}
		}
		#endregion

		public NotificationActionDTO()
		{ 
		}

        public override string ClassKeyName => "NotificationAction";

        [IgnoreDataMember, XmlIgnore]
		public override ClassID CID { get { return ClassID.NotificationAction; } }

		/// <summary>
		/// Unlike the fields above, the collection fields start null and are filled on demand by
		/// their getters.
		/// </summary>
		private DTOCollection<FileCaptureSpecDTO> m_Attachments;
		public Boolean AttachmentsSet = false;

		private DTOCollection<NotificationRecipientDTO> m_Recipients;
		public Boolean RecipientsSet = false;

		public DTOCollection<FileCaptureSpecDTO> Attachments
		{
			get 
			{
				// Merely reading Attachments while the field is null creates an empty collection
				// and raises AttachmentsSet. WriteXml will then pass that empty collection to
				// WriteRelatedCollection.
				if(m_Attachments == null)
				{
					m_Attachments = new DTOCollection<FileCaptureSpecDTO>();
					AttachmentsSet = true;
				}
				return m_Attachments;
			}
			set
			{
				// Assigning null raises the flag but leaves the field null. The next getter call,
				// including the one in WriteXml, replaces it with a new empty collection.
				m_Attachments = value;
				AttachmentsSet = true;
			}
		}
		public DTOCollection<NotificationRecipientDTO> Recipients
		{
			get 
			{
				if(m_Recipients == null)
				{
					m_Recipients = new DTOCollection<NotificationRecipientDTO>();
					RecipientsSet = true;
				}
				return m_Recipients;
			}
			set
			{
				m_Recipients = value;
				RecipientsSet = true;
			}
		}
		protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
		{
			if(base.TryReadXml(context, reader))
			
				return true;
			switch (reader.LocalName)
			{
			case "NotificationSubject":
				m_NotificationSubject = XmlUtil.ReadValue(reader, NotificationSubject);
				NotificationSubjectSet = true;
				return true;
			case "NotificationMessage":
				m_NotificationMessage = XmlUtil.ReadValue(reader, NotificationMessage);
				NotificationMessageSet = true;
				return true;
			case "Severity":
				m_Severity = XmlUtil.ReadValue(reader, Severity);
				SeveritySet = true;
				return true;
			case "Options":
				m_Options = XmlUtil.ReadValue<NotificationTaskOptions>(reader, Options);
				OptionsSet = true;
				return true;
			case "SendConsoleOutput":
				m_SendConsoleOutput = XmlUtil.ReadValue(reader, SendConsoleOutput);
				SendConsoleOutputSet = true;
				return true;
			case "FromName":
				m_FromName = XmlUtil.ReadValue(reader, FromName);
				FromNameSet = true;
				return true;
			case "FromAddress":
				m_FromAddress = XmlUtil.ReadValue(reader, FromAddress);
				FromAddressSet = true;
				return true;
			case "AdditionalHeaders":
				m_AdditionalHeaders = XmlUtil.ReadValue(reader, AdditionalHeaders);
				AdditionalHeadersSet = true;
				return true;
			case "MessageAddressMode":
				m_MessageAddressMode = XmlUtil.ReadValue<MessageAddressMode>(reader, MessageAddressMode);
				MessageAddressModeSet = true;
				return true;
			case "Attachments":
				// ReadRelatedCollection fills both the collection field and its flag through out
				// parameters, bypassing the getter's lazy creation.
				ReadRelatedCollection(context, reader, "Attachments", out m_Attachments, out AttachmentsSet);
				return true;
			case "Recipients":
				ReadRelatedCollection(context, reader, "Recipients", out m_Recipients, out RecipientsSet);
				return true;
			default:
				return CustomReadXml(context, reader);
			}
		}

		public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
		{
			if(context.WrittenObjects.Contains(this))
			{
				writer.WriteAttributeString("ref", UniqueID.ToString());
				return;
			}
			base.WriteXml(context, writer);
			if(IsReference)
				return;
			// Scalar properties are written in declaration order, each only while its flag is
			// raised.
			if(NotificationSubjectSet)
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "NotificationSubject", NotificationSubject);
			if(NotificationMessageSet)
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "NotificationMessage", NotificationMessage);
			if(SeveritySet)
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "Severity", Severity);
			if(OptionsSet)
				XmlUtil.WriteValue<NotificationTaskOptions>(writer, this.TargetDTOVersion, "Options", Options);
			if(SendConsoleOutputSet)
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "SendConsoleOutput", SendConsoleOutput);
			if(FromNameSet)
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "FromName", FromName);
			if(FromAddressSet)
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "FromAddress", FromAddress);
			if(AdditionalHeadersSet)
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "AdditionalHeaders", AdditionalHeaders);
			if(MessageAddressModeSet)
				XmlUtil.WriteValue<MessageAddressMode>(writer, this.TargetDTOVersion, "MessageAddressMode", MessageAddressMode);
			// Collections are written after all scalar properties and before CustomWriteXml. Each
			// is read through its getter, so a flagged but null collection is written as an empty
			// one.
			if(this.AttachmentsSet)
				WriteRelatedCollection(context, writer, "Attachments", Attachments);
			if(this.RecipientsSet)
				WriteRelatedCollection(context, writer, "Recipients", Recipients);
			CustomWriteXml(context, writer);
		}
	}
}
