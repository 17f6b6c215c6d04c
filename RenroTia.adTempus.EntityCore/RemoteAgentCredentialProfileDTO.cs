/*
 * Joins a credential profile to a remote agent and carries a user ID and an encrypted password,
 * writing all of it to XML under the same Set-flag scheme as its sibling classes. Alongside the
 * password it keeps EncryptedPasswordHasValue, which the setter derives and which is written on
 * every full write, so the presence of a password is reported even when the password itself is not
 * sent.
 */
using System.Runtime.Serialization;
using System.Xml;
using System.Xml.Serialization;

using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
	public class RemoteAgentCredentialProfileDTO : ADTObjectDTO, IXmlSerializable
	{
		private string m_UserID;
		public bool UserIDSet;
		private string m_EncryptedPassword;
		public bool EncryptedPasswordSet;
		public bool EncryptedPasswordHasValue;

		public string UserID
		{
			get { return m_UserID; }
			set { m_UserID = value; UserIDSet = true; }
		}
		public string EncryptedPassword
		{
			get { return m_EncryptedPassword; }
			set
			{
				m_EncryptedPassword = value; EncryptedPasswordSet = true;
				// For example, assigning null or "" gives false and assigning "abc" gives true,
				// and the flag always follows the latest assignment.
				EncryptedPasswordHasValue = !string.IsNullOrEmpty(value);
			}
		}
		public RemoteAgentCredentialProfileDTO() : base()
		{
		}

		public override string ClassKeyName
		{
			get { return "RemoteAgentCredentialProfile"; }
		}

		[IgnoreDataMember]
		[XmlIgnore()]
		public override ClassID CID => ClassID.RemoteAgentCredentialProfile;
        private CredentialProfileDTO m_CredentialProfile;
		public bool CredentialProfileSet;
        private RemoteAgentDTO m_RemoteAgent;
		public bool RemoteAgentSet;
        public CredentialProfileDTO CredentialProfile
        {
            get { return m_CredentialProfile; }
            set { m_CredentialProfile = value; CredentialProfileSet = true; }
        }
        public RemoteAgentDTO RemoteAgent
        {
            get { return m_RemoteAgent; }
            set { m_RemoteAgent = value; RemoteAgentSet = true; }
        }

        protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
		{
			if (base.TryReadXml(context, reader)) return true;
			switch (reader.LocalName)
			{
				case "UserID": m_UserID = XmlUtil.ReadValue(reader, UserID); UserIDSet = true; return true;
				// Reading EncryptedPassword fills the backing field directly, so
				// EncryptedPasswordHasValue is not recomputed here. It keeps the value of its own
				// element, or its prior value if that element is absent.
				case "EncryptedPassword": m_EncryptedPassword = XmlUtil.ReadValue(reader, EncryptedPassword); EncryptedPasswordSet = true; return true;
				case "EncryptedPasswordHasValue": EncryptedPasswordHasValue = XmlUtil.ReadValue(reader, false); return true;
				case "CredentialProfile": ReadRelatedDTO(context, reader, "CredentialProfile", out m_CredentialProfile, out CredentialProfileSet); return true;
				case "RemoteAgent": ReadRelatedDTO(context, reader, "RemoteAgent", out m_RemoteAgent, out RemoteAgentSet); return true;
				default: return CustomReadXml(context, reader);
			}
		}
		public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
		{
			if (context.WrittenObjects.Contains(this)) { writer.WriteAttributeString("ref", UniqueID.ToString()); return; }
			base.WriteXml(context, writer);
			if (IsReference) return;

			if (UserIDSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "UserID", UserID);
			if (EncryptedPasswordSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "EncryptedPassword", EncryptedPassword);
			// Unlike every other field, this one has no Set check and is written whenever the
			// object is fully written. It is false if nothing was ever assigned or read into it.
			XmlUtil.WriteValue(writer, TargetDTOVersion, "EncryptedPasswordHasValue", EncryptedPasswordHasValue);
			if (CredentialProfileSet) WriteRelatedDTO(context, writer, "CredentialProfile", CredentialProfile);
			if (RemoteAgentSet) WriteRelatedDTO(context, writer, "RemoteAgent", RemoteAgent);
			CustomWriteXml(context, writer);
		}
	}
}
