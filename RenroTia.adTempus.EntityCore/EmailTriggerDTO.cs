/*
 * Carries an email trigger's mailbox, message-selection, save, polling and server-login settings,
 * plus a link to a messaging service provider, between tiers and to and from XML. Each setter and
 * each read branch raises a per-field Set flag, and WriteXml writes an element only for flagged
 * fields, so an object that was only partly filled round-trips only those fields. The password is
 * tracked twice: the Password value under PasswordSet, and a PasswordHasValue flag that the setter
 * derives and that WriteXml emits on every full write. TryReadXml handles one element per call
 * after the base class declines it, and hands unknown names to CustomReadXml.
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
	public class EmailTriggerDTO : TriggerDTO, System.Xml.Serialization.IXmlSerializable
	{
		private string m_MailboxName;
		public bool MailboxNameSet;

		private string m_SerializedSelectionRules;
		public bool SerializedSelectionRulesSet;

		private bool m_DeleteSelectedMessages;
		public bool DeleteSelectedMessagesSet;

		/// <summary>
		/// A plain bool, so an unassigned value reads as false; TriggerForEachMessageSet is the
		/// only way to tell that apart from an explicit false.
		/// </summary>
		private bool m_TriggerForEachMessage;
		public bool TriggerForEachMessageSet;

		private string m_MessageSaveLocation;
		public bool MessageSaveLocationSet;

		private EmailSaveFormat m_MessageSaveFormat;
		public bool MessageSaveFormatSet;

		/// <summary>
		/// Nullable like the port, protocol and authentication type, so null can be assigned and
		/// written; the Set flag marks whether it was assigned at all.
		/// </summary>
		private int? m_PollingInterval;
		public bool PollingIntervalSet;

		private string m_ServerAddress;
		public bool ServerAddressSet;

		private int? m_ServerPort;
		public bool ServerPortSet;

		private MailFetchProtocol? m_Protocol;
		public bool ProtocolSet;

		private string m_UserID;
		public bool UserIDSet;

		private string m_Password;
		public bool PasswordSet;
		/// <summary>
		/// No Set flag guards this one: the Password setter computes it, and a PasswordHasValue
		/// element read from XML replaces it directly.
		/// </summary>
		public bool PasswordHasValue;

		private int? m_AuthenticationType;
		public bool AuthenticationTypeSet;


		public string MailboxName 
		{
			get { return m_MailboxName;}
			set { m_MailboxName = value; MailboxNameSet = true; }
		}

		public string SerializedSelectionRules 
		{
			get { return m_SerializedSelectionRules;}
			set { m_SerializedSelectionRules = value; SerializedSelectionRulesSet = true; }
		}

		public bool DeleteSelectedMessages 
		{
			get { return m_DeleteSelectedMessages;}
			set { m_DeleteSelectedMessages = value; DeleteSelectedMessagesSet = true; }
		}

		public bool TriggerForEachMessage 
		{
			get { return m_TriggerForEachMessage;}
			set { m_TriggerForEachMessage = value; TriggerForEachMessageSet = true; }
		}

		public string MessageSaveLocation 
		{
			get { return m_MessageSaveLocation;}
			set { m_MessageSaveLocation = value; MessageSaveLocationSet = true; }
		}

		public EmailSaveFormat MessageSaveFormat 
		{
			get { return m_MessageSaveFormat;}
			set { m_MessageSaveFormat = value; MessageSaveFormatSet = true; }
		}

		public int? PollingInterval 
		{
			get { return m_PollingInterval;}
			set { m_PollingInterval = value; PollingIntervalSet = true; }
		}

		public string ServerAddress 
		{
			get { return m_ServerAddress;}
			set { m_ServerAddress = value; ServerAddressSet = true; }
		}

		public int? ServerPort 
		{
			get { return m_ServerPort;}
			set { m_ServerPort = value; ServerPortSet = true; }
		}

		public MailFetchProtocol? Protocol 
		{
			get { return m_Protocol;}
			set { m_Protocol = value; ProtocolSet = true; }
		}

		public string UserID 
		{
			get { return m_UserID;}
			set { m_UserID = value; UserIDSet = true; }
		}

		public string Password 
		{
			get { return m_Password;}
			// Null or empty gives PasswordHasValue false and any other string gives true; only
			// this setter derives it, and the XML read path does not.
			set { m_Password = value; PasswordSet = true; PasswordHasValue = !string.IsNullOrEmpty(value); }
		}

		public int? AuthenticationType 
		{
			get { return m_AuthenticationType;}
			set { m_AuthenticationType = value; AuthenticationTypeSet = true; }
		}


		public EmailTriggerDTO() 
		{
		}

		public override String ClassKeyName
		{
			get { return "EmailTrigger"; }
		}

		/// <summary>
		/// CID is constant for the type, and these attributes keep it out of XmlSerializer and
		/// data-contract output.
		/// </summary>
		[XmlIgnore]
		[IgnoreDataMember]
		public override ClassID CID
		{
			get
			{
				return ClassID.EmailTrigger;
			}
		}


		private MessagingServiceProviderDTO m_MessagingServiceProvider;
		public bool MessagingServiceProviderSet;

		public MessagingServiceProviderDTO MessagingServiceProvider
		{
			get { return m_MessagingServiceProvider; }
			set { m_MessagingServiceProvider = value; MessagingServiceProviderSet = true; }
		}


		/// <summary>
		/// Returns true when the current element was consumed; the base class is tried first, so
		/// any name it handles is never matched here.
		/// </summary>
		protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
		{
			if (base.TryReadXml(context, reader))
				return true;

			switch (reader.LocalName)
			{
				case "MailboxName":     
					// Writes the backing field and raises the flag by hand instead of calling the
					// setter, passing the current value to XmlUtil.ReadValue along with the
					// reader.
					m_MailboxName = XmlUtil.ReadValue(reader, this.MailboxName);
					this.MailboxNameSet = true;
					return true;

				case "SerializedSelectionRules":     
					m_SerializedSelectionRules = XmlUtil.ReadValue(reader, this.SerializedSelectionRules);
					this.SerializedSelectionRulesSet = true;
					return true;

				case "DeleteSelectedMessages":     
					m_DeleteSelectedMessages = XmlUtil.ReadValue(reader, this.DeleteSelectedMessages);
					this.DeleteSelectedMessagesSet = true;
					return true;

				case "TriggerForEachMessage":     
					m_TriggerForEachMessage = XmlUtil.ReadValue(reader, this.TriggerForEachMessage);
					this.TriggerForEachMessageSet = true;
					return true;

				case "MessageSaveLocation":     
					m_MessageSaveLocation = XmlUtil.ReadValue(reader, this.MessageSaveLocation);
					this.MessageSaveLocationSet = true;
					return true;

				case "MessageSaveFormat":     
					m_MessageSaveFormat = XmlUtil.ReadValue<EmailSaveFormat>(reader, this.MessageSaveFormat);
					this.MessageSaveFormatSet = true;
					return true;

				case "PollingInterval":     
					m_PollingInterval = XmlUtil.ReadValue(reader, this.PollingInterval);
					this.PollingIntervalSet = true;
					return true;

				case "ServerAddress":     
					m_ServerAddress = XmlUtil.ReadValue(reader, this.ServerAddress);
					this.ServerAddressSet = true;
					return true;

				case "ServerPort":     
					m_ServerPort = XmlUtil.ReadValue(reader, this.ServerPort);
					this.ServerPortSet = true;
					return true;

				case "Protocol":     
					m_Protocol = XmlUtil.ReadValue<MailFetchProtocol>(reader, this.Protocol);
					this.ProtocolSet = true;
					return true;

				case "UserID":     
					m_UserID = XmlUtil.ReadValue(reader, this.UserID);
					this.UserIDSet = true;
					return true;

				case "Password":     
					// Goes to the field, not the property, so PasswordHasValue is left alone:
					// after reading only a Password element of "abc", a new object still reports
					// false.
					m_Password = XmlUtil.ReadValue(reader, this.Password);
					this.PasswordSet = true;
					return true;
				case "PasswordHasValue":     
					// Uses false as the second argument instead of the current flag, and sets no
					// Set flag.
					this.PasswordHasValue = XmlUtil.ReadValue(reader, false);
					return true;

				case "AuthenticationType":     
					m_AuthenticationType = XmlUtil.ReadValue(reader, this.AuthenticationType);
					this.AuthenticationTypeSet = true;
					return true;
				case "MessagingServiceProvider":
					// ReadRelatedDTO fills the field and MessagingServiceProviderSet together
					// through out parameters.
					this.ReadRelatedDTO<MessagingServiceProviderDTO>(context, reader, "MessagingServiceProvider", out m_MessagingServiceProvider, out this.MessagingServiceProviderSet);
					return true;
				default:
					// Any name not matched above is handed to CustomReadXml, and its result is
					// returned.
					return this.CustomReadXml(context, reader);
			}
		}


		
		public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
		{
			// An object already written in this context is written only as a ref attribute holding
			// its UniqueID, so a shared instance is not expanded again; the attribute must precede
			// any child content, as XmlWriter requires.
			if (context.WrittenObjects.Contains(this))
			{
				writer.WriteAttributeString("ref", this.UniqueID.ToString());
				return;
			}

            base.WriteXml(context, writer);
            // Once the base class has written its part, a reference-only object stops without
            // writing any trigger fields.
            if (IsReference)
                return;

            // Each field is written only if flagged; with just ServerAddress and PollingInterval
            // assigned, those two are the only field elements written besides PasswordHasValue.
            if (this.MailboxNameSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "MailboxName", this.MailboxName);
            if (this.SerializedSelectionRulesSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "SerializedSelectionRules", this.SerializedSelectionRules);
            if (this.DeleteSelectedMessagesSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "DeleteSelectedMessages", this.DeleteSelectedMessages);
            if (this.TriggerForEachMessageSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "TriggerForEachMessage", this.TriggerForEachMessage);
            if (this.MessageSaveLocationSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "MessageSaveLocation", this.MessageSaveLocation);
            if (this.MessageSaveFormatSet)
                XmlUtil.WriteValue<EmailSaveFormat>(writer, this.TargetDTOVersion, "MessageSaveFormat", this.MessageSaveFormat);
            if (this.PollingIntervalSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "PollingInterval", this.PollingInterval);
            if (this.ServerAddressSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ServerAddress", this.ServerAddress);
            if (this.ServerPortSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ServerPort", this.ServerPort);
            if (this.ProtocolSet)
                XmlUtil.WriteValue<MailFetchProtocol>(writer, this.TargetDTOVersion, "Protocol", this.Protocol);
            if (this.UserIDSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "UserID", this.UserID);
            if (this.PasswordSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "Password", this.Password);
            // Written with no Set check, so every full write includes it, even when Password was
            // never assigned.
            XmlUtil.WriteValue(writer, this.TargetDTOVersion, "PasswordHasValue", this.PasswordHasValue);
            if (this.AuthenticationTypeSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "AuthenticationType", this.AuthenticationType);
            // The provider is written through WriteRelatedDTO only when flagged, and that includes
            // an assigned null.
            if (this.MessagingServiceProviderSet)
            {
                WriteRelatedDTO(context, writer, "MessagingServiceProvider", this.MessagingServiceProvider);
            }
            // CustomWriteXml comes last, after every generated element.
            this.CustomWriteXml(context, writer);
        }
	}
}
