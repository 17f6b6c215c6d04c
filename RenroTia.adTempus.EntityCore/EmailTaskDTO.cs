/*
 * Carries an email task's mailbox, message-selection, save and server-login settings, plus links
 * to a messaging service provider and a script, between tiers and to and from XML. As with the
 * other DTOs here, setters and read branches raise per-field Set flags, and WriteXml writes only
 * the flagged fields. Password is the exception: a separate PasswordHasValue flag sits beside it
 * and is written on every full write, so its value is in the output even when the Password element
 * is left out. Reading runs base class, then this switch, then CustomReadXml; writing runs the ref
 * check, the base class, these fields, then CustomWriteXml.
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
	public class EmailTaskDTO : TaskDTO, System.Xml.Serialization.IXmlSerializable
	{
		private string m_MailboxName;
		public bool MailboxNameSet;

		private string m_SerializedSelectionRules;
		public bool SerializedSelectionRulesSet;

		private bool m_DeleteSelectedMessages;
		public bool DeleteSelectedMessagesSet;

		private string m_MessageSaveLocation;
		public bool MessageSaveLocationSet;

		private EmailSaveFormat m_MessageSaveFormat;
		public bool MessageSaveFormatSet;

		private string m_ServerAddress;
		public bool ServerAddressSet;

		/// <summary>
		/// Port, protocol and authentication type are nullable, so null can be an assigned value;
		/// the Set flag is what separates an assigned null from a field that was never touched.
		/// </summary>
		private int? m_ServerPort;
		public bool ServerPortSet;

		private MailFetchProtocol? m_Protocol;
		public bool ProtocolSet;

		private string m_UserID;
		public bool UserIDSet;

		private string m_Password;
		public bool PasswordSet;
		/// <summary>
		/// Has no Set flag of its own: the Password setter derives it, and reading a
		/// PasswordHasValue element overwrites it directly.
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
			// Assigning null or an empty string gives PasswordHasValue false, and assigning "abc"
			// gives true; this derivation happens only in the setter, not when the field is read
			// from XML.
			set { m_Password = value; PasswordSet = true; PasswordHasValue = !string.IsNullOrEmpty(value); }
		}

		public int? AuthenticationType 
		{
			get { return m_AuthenticationType;}
			set { m_AuthenticationType = value; AuthenticationTypeSet = true; }
		}


		public EmailTaskDTO() 
		{
		}

		public override String ClassKeyName
		{
			get { return "EmailTask"; }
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
				return ClassID.EmailTask;
			}
		}


		private MessagingServiceProviderDTO m_MessagingServiceProvider;
		public bool MessagingServiceProviderSet;

		public MessagingServiceProviderDTO MessagingServiceProvider
		{
			get { return m_MessagingServiceProvider; }
			set { m_MessagingServiceProvider = value; MessagingServiceProviderSet = true; }
		}


		private ScriptDTO m_Script;
		public bool ScriptSet;

		public ScriptDTO Script
		{
			get { return m_Script; }
			set { m_Script = value; ScriptSet = true; }
		}


		/// <summary>
		/// Returns true when the element was consumed; base-class element names are matched first
		/// and never reach this switch.
		/// </summary>
		protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
		{
			if (base.TryReadXml(context, reader))
				return true;

			switch (reader.LocalName)
			{
				case "MailboxName":     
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

				case "MessageSaveLocation":     
					m_MessageSaveLocation = XmlUtil.ReadValue(reader, this.MessageSaveLocation);
					this.MessageSaveLocationSet = true;
					return true;

				case "MessageSaveFormat":     
					m_MessageSaveFormat = XmlUtil.ReadValue<EmailSaveFormat>(reader, this.MessageSaveFormat);
					this.MessageSaveFormatSet = true;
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
					// Sets the field, not the property, so PasswordHasValue is not recomputed:
					// reading a Password element of "abc" with no PasswordHasValue element leaves
					// a new object reporting false.
					m_Password = XmlUtil.ReadValue(reader, this.Password);
					this.PasswordSet = true;
					return true;
				case "PasswordHasValue":     
					// Passes false rather than the current flag as the second argument, unlike the
					// other branches, and raises no Set flag.
					this.PasswordHasValue = XmlUtil.ReadValue(reader, false);
					return true;

				case "AuthenticationType":     
					m_AuthenticationType = XmlUtil.ReadValue(reader, this.AuthenticationType);
					this.AuthenticationTypeSet = true;
					return true;
				case "MessagingServiceProvider":
					// ReadRelatedDTO returns both the related object and its Set flag through out
					// parameters.
					this.ReadRelatedDTO<MessagingServiceProviderDTO>(context, reader, "MessagingServiceProvider", out m_MessagingServiceProvider, out this.MessagingServiceProviderSet);
					return true;
				case "Script":
					this.ReadRelatedDTO<ScriptDTO>(context, reader, "Script", out m_Script, out this.ScriptSet);
					return true;
				default:
					// Unrecognised names go to CustomReadXml, whose result becomes this method's
					// result.
					return this.CustomReadXml(context, reader);
			}
		}


		
		public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
		{
			// An object already written in this context becomes only a ref attribute holding its
			// UniqueID; it must be written before any child element, as XmlWriter requires.
			if (context.WrittenObjects.Contains(this))
			{
				writer.WriteAttributeString("ref", this.UniqueID.ToString());
				return;
			}

            base.WriteXml(context, writer);
            // A reference-only object stops after the base class output, with none of the fields
            // below.
            if (IsReference)
                return;

            if (this.MailboxNameSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "MailboxName", this.MailboxName);
            if (this.SerializedSelectionRulesSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "SerializedSelectionRules", this.SerializedSelectionRules);
            if (this.DeleteSelectedMessagesSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "DeleteSelectedMessages", this.DeleteSelectedMessages);
            if (this.MessageSaveLocationSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "MessageSaveLocation", this.MessageSaveLocation);
            if (this.MessageSaveFormatSet)
                XmlUtil.WriteValue<EmailSaveFormat>(writer, this.TargetDTOVersion, "MessageSaveFormat", this.MessageSaveFormat);
            if (this.ServerAddressSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ServerAddress", this.ServerAddress);
            if (this.ServerPortSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ServerPort", this.ServerPort);
            if (this.ProtocolSet)
                XmlUtil.WriteValue<MailFetchProtocol>(writer, this.TargetDTOVersion, "Protocol", this.Protocol);
            if (this.UserIDSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "UserID", this.UserID);
            // Password follows the usual rule and is written only once it has been assigned or
            // read.
            if (this.PasswordSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "Password", this.Password);
            // Written with no Set check, so every full write carries it even when Password was
            // never assigned.
            XmlUtil.WriteValue(writer, this.TargetDTOVersion, "PasswordHasValue", this.PasswordHasValue);
            if (this.AuthenticationTypeSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "AuthenticationType", this.AuthenticationType);
            // Related objects go through WriteRelatedDTO only when flagged, including an assigned
            // null.
            if (this.MessagingServiceProviderSet)
            {
                WriteRelatedDTO(context, writer, "MessagingServiceProvider", this.MessagingServiceProvider);
            }
            if (this.ScriptSet)
            {
                WriteRelatedDTO(context, writer, "Script", this.Script);
            }
            // CustomWriteXml runs after every generated element.
            this.CustomWriteXml(context, writer);
        }
	}
}
