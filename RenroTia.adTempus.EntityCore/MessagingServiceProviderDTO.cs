/*
 * Holds a set of messaging-service settings as a data-transfer object and moves them to and from
 * XML. Each data property pairs a private backing field with a public ...Set flag that its setter
 * raises, so the object records which values were assigned, not only their contents. TryReadXml
 * lets the base class try each element first. It then matches the element's name to one property,
 * fills that property's field and raises its flag, and passes unknown names to CustomReadXml.
 * WriteXml either emits a ref attribute for an object already in the context, or writes the base
 * content followed by the flagged properties, and ends with CustomWriteXml.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using System.Runtime.Serialization;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
	public partial class MessagingServiceProviderDTO : ADTObjectDTO, IXmlSerializable
	{
		#region properties
		private String m_Name;
		/// <summary>
		/// Raised by the setter and by TryReadXml, and not cleared by code in this class. WriteXml
		/// emits Name only while this is true, which separates a Name that was never assigned from
		/// one assigned null.
		/// </summary>
		public Boolean NameSet = false;
		
		/// <summary>
		/// Nullable, so the setting can hold no number at all. The Set flag, not the null, decides
		/// whether it is written.
		/// </summary>
		private Nullable<Int32> m_MaxMessages;
		public Boolean MaxMessagesSet = false;

		private Nullable<Int32> m_MaxMessageLength;
		public Boolean MaxMessageLengthSet = false;

		private String m_Protocol;
		public Boolean ProtocolSet = false;

		private String m_EncryptedServicePassword;
		public Boolean EncryptedServicePasswordSet = false;
		/// <summary>
		/// Unlike the ...Set flags, the setter recomputes this from the password text, and it can
		/// also be read from its own XML element. WriteXml writes it even when the password itself
		/// is left out, so the output can report that a password exists without the password
		/// element.
		/// </summary>
		public Boolean EncryptedServicePasswordHasValue;

		private String m_ServerAddress;
		public Boolean ServerAddressSet = false;

		private String m_OAuth2Provider;
		public Boolean OAuth2ProviderSet = false;

		/// <summary>
		/// A plain Boolean: unassigned reads as false, and only SplitLongMessagesSet tells that
		/// apart from an assigned false.
		/// </summary>
		private Boolean m_SplitLongMessages;
		public Boolean SplitLongMessagesSet = false;

		private MessagingServiceType m_MessagingServiceType;
		public Boolean MessagingServiceTypeSet = false;

		private String m_UserID;
		public Boolean UserIDSet = false;

		private String m_FirewallData;
		public Boolean FirewallDataSet = false;

		private String m_FirewallHost;
		public Boolean FirewallHostSet = false;

		private String m_Prefix;
		public Boolean PrefixSet = false;

		private String m_FirewallUserID;
		public Boolean FirewallUserIDSet = false;

		private String m_EncryptedFirewallPassword;
		public Boolean EncryptedFirewallPasswordSet = false;
		public Boolean EncryptedFirewallPasswordHasValue;
		
		private Nullable<Int32> m_FirewallPort;
		public Boolean FirewallPortSet = false;

		private Nullable<FirewallType> m_FirewallType;
		public Boolean FirewallTypeSet = false;

		private Nullable<Int32> m_ServerPort;
		public Boolean ServerPortSet = false;

		private Nullable<Int32> m_Priority;
		public Boolean PrioritySet = false;

		private Nullable<Int32> m_TerminalTimeout;
		public Boolean TerminalTimeoutSet = false;

		private Nullable<Int32> m_AuthenticationType;
		public Boolean AuthenticationTypeSet = false;

		private String m_ReturnAddress;
		public Boolean ReturnAddressSet = false;

		private String m_SenderName;
		public Boolean SenderNameSet = false;

		private Boolean m_Enabled;
		public Boolean EnabledSet = false;

		private Nullable<MailFetchProtocol> m_MailFetchProtocol;
		public Boolean MailFetchProtocolSet = false;

		private Nullable<SMSNetworkProtocol> m_SMSTransmissionType;
		public Boolean SMSTransmissionTypeSet = false;

		public String Name
		{
			get 
			{
				return m_Name;
			}
			// Any assignment raises NameSet, including null or the same value assigned again.
			set
			{
				m_Name = value;
				NameSet = true;
			}
		}

		public Nullable<Int32> MaxMessages
		{
			get 
			{
				return m_MaxMessages;
			}
			set
			{
				m_MaxMessages = value;
				MaxMessagesSet = true;
			}
		}


		public Nullable<Int32> MaxMessageLength
		{
			get 
			{
				return m_MaxMessageLength;
			}
			set
			{
				m_MaxMessageLength = value;
				MaxMessageLengthSet = true;
			}
		}


		public String Protocol
		{
			get 
			{
				return m_Protocol;
			}
			set
			{
				m_Protocol = value;
				ProtocolSet = true;
			}
		}


		public String EncryptedServicePassword
		{
			get 
			{
				return m_EncryptedServicePassword;
			}
			set
			{
				m_EncryptedServicePassword = value;
				EncryptedServicePasswordSet = true;
				// For example, assigning "" or null stores it and raises
				// EncryptedServicePasswordSet but leaves HasValue false, while any non-empty
				// string makes it true.
				EncryptedServicePasswordHasValue = !String.IsNullOrEmpty(value);
			}
		}


		public String ServerAddress
		{
			get 
			{
				return m_ServerAddress;
			}
			set
			{
				m_ServerAddress = value;
				ServerAddressSet = true;
			}
		}


		public String OAuth2Provider
		{
			get 
			{
				return m_OAuth2Provider;
			}
			set
			{
				m_OAuth2Provider = value;
				OAuth2ProviderSet = true;
			}
		}


		public Boolean SplitLongMessages
		{
			get 
			{
				return m_SplitLongMessages;
			}
			set
			{
				m_SplitLongMessages = value;
				SplitLongMessagesSet = true;
			}
		}


		public MessagingServiceType MessagingServiceType
		{
			get 
			{
				return m_MessagingServiceType;
			}
			set
			{
				m_MessagingServiceType = value;
				MessagingServiceTypeSet = true;
			}
		}


		public String UserID
		{
			get 
			{
				return m_UserID;
			}
			set
			{
				m_UserID = value;
				UserIDSet = true;
			}
		}


		public String FirewallData
		{
			get 
			{
				return m_FirewallData;
			}
			set
			{
				m_FirewallData = value;
				FirewallDataSet = true;
			}
		}


		public String FirewallHost
		{
			get 
			{
				return m_FirewallHost;
			}
			set
			{
				m_FirewallHost = value;
				FirewallHostSet = true;
			}
		}


		public String Prefix
		{
			get 
			{
				return m_Prefix;
			}
			set
			{
				m_Prefix = value;
				PrefixSet = true;
			}
		}


		public String FirewallUserID
		{
			get 
			{
				return m_FirewallUserID;
			}
			set
			{
				m_FirewallUserID = value;
				FirewallUserIDSet = true;
			}
		}


		public String EncryptedFirewallPassword
		{
			get 
			{
				return m_EncryptedFirewallPassword;
			}
			set
			{
				m_EncryptedFirewallPassword = value;
				EncryptedFirewallPasswordSet = true;
				// Same rule as the service password: null or "" gives false, and any other string
				// gives true.
				EncryptedFirewallPasswordHasValue = !String.IsNullOrEmpty(value);
			}
		}


		public Nullable<Int32> FirewallPort
		{
			get 
			{
				return m_FirewallPort;
			}
			set
			{
				m_FirewallPort = value;
				FirewallPortSet = true;
			}
		}


		public Nullable<FirewallType> FirewallType
		{
			get 
			{
				return m_FirewallType;
			}
			set
			{
				m_FirewallType = value;
				FirewallTypeSet = true;
			}
		}


		public Nullable<Int32> ServerPort
		{
			get 
			{
				return m_ServerPort;
			}
			set
			{
				m_ServerPort = value;
				ServerPortSet = true;
			}
		}


		public Nullable<Int32> Priority
		{
			get 
			{
				return m_Priority;
			}
			set
			{
				m_Priority = value;
				PrioritySet = true;
			}
		}


		public Nullable<Int32> TerminalTimeout
		{
			get 
			{
				return m_TerminalTimeout;
			}
			set
			{
				m_TerminalTimeout = value;
				TerminalTimeoutSet = true;
			}
		}


		public Nullable<Int32> AuthenticationType
		{
			get 
			{
				return m_AuthenticationType;
			}
			set
			{
				m_AuthenticationType = value;
				AuthenticationTypeSet = true;
			}
		}


		public String ReturnAddress
		{
			get 
			{
				return m_ReturnAddress;
			}
			set
			{
				m_ReturnAddress = value;
				ReturnAddressSet = true;
			}
		}


		public String SenderName
		{
			get 
			{
				return m_SenderName;
			}
			set
			{
				m_SenderName = value;
				SenderNameSet = true;
			}
		}


		public Boolean Enabled
		{
			get 
			{
				return m_Enabled;
			}
			set
			{
				m_Enabled = value;
				EnabledSet = true;
			}
		}


		public Nullable<MailFetchProtocol> MailFetchProtocol
		{
			get 
			{
				return m_MailFetchProtocol;
			}
			set
			{
				m_MailFetchProtocol = value;
				MailFetchProtocolSet = true;
			}
		}


		public Nullable<SMSNetworkProtocol> SMSTransmissionType
		{
			get 
			{
				return m_SMSTransmissionType;
			}
			set
			{
				m_SMSTransmissionType = value;
				SMSTransmissionTypeSet = true;
			}
		}
		#endregion

		/// <summary>
		/// Leaves every Set flag false, so a new object writes no property elements apart from the
		/// two HasValue flags, which WriteXml writes without a flag check.
		/// </summary>
		public MessagingServiceProviderDTO()
		{ 
		}

        /// <summary>
        /// Constant key string this class reports about itself.
        /// </summary>
        public override string ClassKeyName => "MessagingServiceProvider";

        /// <summary>
        /// CID is computed and constant, and these attributes keep it out of data-contract and
        /// XmlSerializer output.
        /// </summary>
        [IgnoreDataMember, XmlIgnore]
		public override ClassID CID { get { return ClassID.MessagingServiceProvider; } }

		protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
		{
			// The base class sees each element first, and if it consumes the element the switch
			// below is skipped. An element name the base handles therefore never reaches a case
			// here.
			if(base.TryReadXml(context, reader))
			
				return true;
			// Matching uses LocalName only, so an element's namespace prefix does not change which
			// case runs.
			switch (reader.LocalName)
			{
			case "Name":
				// Each case writes the backing field directly and raises the flag by hand. The
				// current property value is passed as ReadValue's second argument, and its type
				// also picks the ReadValue overload.
				m_Name = XmlUtil.ReadValue(reader, Name);
				NameSet = true;
				return true;
			case "MaxMessages":
				m_MaxMessages = XmlUtil.ReadValue(reader, MaxMessages);
				MaxMessagesSet = true;
				return true;
			case "MaxMessageLength":
				m_MaxMessageLength = XmlUtil.ReadValue(reader, MaxMessageLength);
				MaxMessageLengthSet = true;
				return true;
			case "Protocol":
				m_Protocol = XmlUtil.ReadValue(reader, Protocol);
				ProtocolSet = true;
				return true;
			case "EncryptedServicePassword":
				// Assigning the field directly skips the setter, so
				// EncryptedServicePasswordHasValue is not recomputed here. It keeps what its own
				// element, or an earlier assignment, gave it.
				m_EncryptedServicePassword = XmlUtil.ReadValue(reader, EncryptedServicePassword);
				EncryptedServicePasswordSet = true;
				return true;
			case "EncryptedServicePasswordHasValue":
				// This flag has no Set flag of its own, so reading it raises nothing else.
				EncryptedServicePasswordHasValue = XmlUtil.ReadValue(reader, false);
				return true;
			case "ServerAddress":
				m_ServerAddress = XmlUtil.ReadValue(reader, ServerAddress);
				ServerAddressSet = true;
				return true;
			case "OAuth2Provider":
				m_OAuth2Provider = XmlUtil.ReadValue(reader, OAuth2Provider);
				OAuth2ProviderSet = true;
				return true;
			case "SplitLongMessages":
				m_SplitLongMessages = XmlUtil.ReadValue(reader, SplitLongMessages);
				SplitLongMessagesSet = true;
				return true;
			case "MessagingServiceType":
				m_MessagingServiceType = XmlUtil.ReadValue<MessagingServiceType>(reader, MessagingServiceType);
				MessagingServiceTypeSet = true;
				return true;
			case "UserID":
				m_UserID = XmlUtil.ReadValue(reader, UserID);
				UserIDSet = true;
				return true;
			case "FirewallData":
				m_FirewallData = XmlUtil.ReadValue(reader, FirewallData);
				FirewallDataSet = true;
				return true;
			case "FirewallHost":
				m_FirewallHost = XmlUtil.ReadValue(reader, FirewallHost);
				FirewallHostSet = true;
				return true;
			case "Prefix":
				m_Prefix = XmlUtil.ReadValue(reader, Prefix);
				PrefixSet = true;
				return true;
			case "FirewallUserID":
				m_FirewallUserID = XmlUtil.ReadValue(reader, FirewallUserID);
				FirewallUserIDSet = true;
				return true;
			case "EncryptedFirewallPassword":
				m_EncryptedFirewallPassword = XmlUtil.ReadValue(reader, EncryptedFirewallPassword);
				EncryptedFirewallPasswordSet = true;
				return true;
			case "EncryptedFirewallPasswordHasValue":
				EncryptedFirewallPasswordHasValue = XmlUtil.ReadValue(reader, false);
				return true;
			case "FirewallPort":
				m_FirewallPort = XmlUtil.ReadValue(reader, FirewallPort);
				FirewallPortSet = true;
				return true;
			case "FirewallType":
				// The field is nullable, but the type argument is the plain enum type, and the
				// result is assigned to the nullable field.
				m_FirewallType = XmlUtil.ReadValue<FirewallType>(reader, FirewallType);
				FirewallTypeSet = true;
				return true;
			case "ServerPort":
				m_ServerPort = XmlUtil.ReadValue(reader, ServerPort);
				ServerPortSet = true;
				return true;
			case "Priority":
				m_Priority = XmlUtil.ReadValue(reader, Priority);
				PrioritySet = true;
				return true;
			case "TerminalTimeout":
				m_TerminalTimeout = XmlUtil.ReadValue(reader, TerminalTimeout);
				TerminalTimeoutSet = true;
				return true;
			case "AuthenticationType":
				m_AuthenticationType = XmlUtil.ReadValue(reader, AuthenticationType);
				AuthenticationTypeSet = true;
				return true;
			case "ReturnAddress":
				m_ReturnAddress = XmlUtil.ReadValue(reader, ReturnAddress);
				ReturnAddressSet = true;
				return true;
			case "SenderName":
				m_SenderName = XmlUtil.ReadValue(reader, SenderName);
				SenderNameSet = true;
				return true;
			case "Enabled":
				m_Enabled = XmlUtil.ReadValue(reader, Enabled);
				EnabledSet = true;
				return true;
			case "MailFetchProtocol":
				m_MailFetchProtocol = XmlUtil.ReadValue<MailFetchProtocol>(reader, MailFetchProtocol);
				MailFetchProtocolSet = true;
				return true;
			case "SMSTransmissionType":
				m_SMSTransmissionType = XmlUtil.ReadValue<SMSNetworkProtocol>(reader, SMSTransmissionType);
				SMSTransmissionTypeSet = true;
				return true;
			default:
				// Elements that no case matches go to CustomReadXml, and its result becomes this
				// method's result, in place of the true that each case above returns.
				return CustomReadXml(context, reader);
			}
		}

		public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
		{
			// An object already in context.WrittenObjects is written only as a ref attribute
			// holding its UniqueID, and nothing more. This check must come before any other
			// output, because XmlWriter accepts attributes only ahead of element content.
			if(context.WrittenObjects.Contains(this))
			{
				writer.WriteAttributeString("ref", UniqueID.ToString());
				return;
			}
			// The base content is written before the IsReference check, so reference objects still
			// get it.
			base.WriteXml(context, writer);
			// When IsReference is true, only what the base class wrote is kept and none of this
			// class's properties are written.
			if(IsReference)
				return;
			// Each property is written only when its Set flag is raised, so unassigned ones are
			// absent and a reader leaves their flags false. A property assigned null still has its
			// flag raised, so it is still passed to WriteValue.
			if(NameSet)
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "Name", Name);
			if(MaxMessagesSet)
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "MaxMessages", MaxMessages);
			if(MaxMessageLengthSet)
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "MaxMessageLength", MaxMessageLength);
			if(ProtocolSet)
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "Protocol", Protocol);
			if(EncryptedServicePasswordSet)
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "EncryptedServicePassword", EncryptedServicePassword);
			// Not guarded by a flag, so every full write states whether a non-empty service
			// password was known, even when EncryptedServicePassword itself is omitted.
			XmlUtil.WriteValue(writer, this.TargetDTOVersion, "EncryptedServicePasswordHasValue", this.EncryptedServicePasswordHasValue);
			if(ServerAddressSet)
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ServerAddress", ServerAddress);
			if(OAuth2ProviderSet)
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "OAuth2Provider", OAuth2Provider);
			if(SplitLongMessagesSet)
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "SplitLongMessages", SplitLongMessages);
			if(MessagingServiceTypeSet)
				XmlUtil.WriteValue<MessagingServiceType>(writer, this.TargetDTOVersion, "MessagingServiceType", MessagingServiceType);
			if(UserIDSet)
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "UserID", UserID);
			if(FirewallDataSet)
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "FirewallData", FirewallData);
			if(FirewallHostSet)
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "FirewallHost", FirewallHost);
			if(PrefixSet)
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "Prefix", Prefix);
			if(FirewallUserIDSet)
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "FirewallUserID", FirewallUserID);
			if(EncryptedFirewallPasswordSet)
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "EncryptedFirewallPassword", EncryptedFirewallPassword);
			// Written unconditionally for the same reason as the service-password flag above.
			XmlUtil.WriteValue(writer, this.TargetDTOVersion, "EncryptedFirewallPasswordHasValue", this.EncryptedFirewallPasswordHasValue);
			if(FirewallPortSet)
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "FirewallPort", FirewallPort);
			if(FirewallTypeSet)
				XmlUtil.WriteValue<FirewallType>(writer, this.TargetDTOVersion, "FirewallType", FirewallType);
			if(ServerPortSet)
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ServerPort", ServerPort);
			if(PrioritySet)
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "Priority", Priority);
			if(TerminalTimeoutSet)
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "TerminalTimeout", TerminalTimeout);
			if(AuthenticationTypeSet)
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "AuthenticationType", AuthenticationType);
			if(ReturnAddressSet)
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ReturnAddress", ReturnAddress);
			if(SenderNameSet)
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "SenderName", SenderName);
			if(EnabledSet)
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "Enabled", Enabled);
			if(MailFetchProtocolSet)
				XmlUtil.WriteValue<MailFetchProtocol>(writer, this.TargetDTOVersion, "MailFetchProtocol", MailFetchProtocol);
			if(SMSTransmissionTypeSet)
				XmlUtil.WriteValue<SMSNetworkProtocol>(writer, this.TargetDTOVersion, "SMSTransmissionType", SMSTransmissionType);
			// CustomWriteXml runs last, so anything it writes follows all the standard property
			// elements.
			CustomWriteXml(context, writer);
		}
	}
}
