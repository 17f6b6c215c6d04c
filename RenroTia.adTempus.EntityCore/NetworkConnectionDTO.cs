/*
 * Holds a drive letter, a path and a related credential object, and moves them to and from XML.
 * Each property has a Set flag that is raised on assignment. Reading lets the base class try each
 * element first and passes unknown names to CustomReadXml. Writing emits a ref attribute for an
 * object already written, stops after the base content when IsReference is true, and otherwise
 * writes only the flagged properties.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using System.Runtime.Serialization;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
	public partial class NetworkConnectionDTO : ResourceDTO, IXmlSerializable
	{
		#region properties
		private String m_DriveLetter;
		public Boolean DriveLetterSet = false;
		
		private String m_Path;
		public Boolean PathSet = false;
		
		private CredentialProfileDTO m_Credentials;
		public Boolean CredentialsSet = false;
		
		public String DriveLetter
		{
			get 
			{
				return m_DriveLetter;
			}
			set
			{
				m_DriveLetter = value;
				DriveLetterSet = true;
			}
		}

		public String Path
		{
			get 
			{
				return m_Path;
			}
			set
			{
				m_Path = value;
				PathSet = true;
			}
		}
		#endregion

		public NetworkConnectionDTO()
		{ 
		}

        public override string ClassKeyName => "NetworkConnection";

        [IgnoreDataMember, XmlIgnore]
		public override ClassID CID { get { return ClassID.NetworkConnection; } }

		public CredentialProfileDTO Credentials
		{
			get 
			{
				return m_Credentials;
			}
			set
			{
				m_Credentials = value;
				CredentialsSet = true;
			}
		}
		protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
		{
			if(base.TryReadXml(context, reader))
			
				return true;
			switch (reader.LocalName)
			{
			case "DriveLetter":
				m_DriveLetter = XmlUtil.ReadValue(reader, DriveLetter);
				DriveLetterSet = true;
				return true;
			case "Path":
				m_Path = XmlUtil.ReadValue(reader, Path);
				PathSet = true;
				return true;
			case "Credentials":
				// ReadRelatedDTO assigns both the credential field and CredentialsSet through out
				// parameters, so this case does not raise the flag itself.
				ReadRelatedDTO(context, reader, "Credentials", out m_Credentials, out CredentialsSet);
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
			if(DriveLetterSet)
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "DriveLetter", DriveLetter);
			if(PathSet)
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "Path", Path);
			// The credential is written as a related object through WriteRelatedDTO rather than
			// XmlUtil. It is passed whenever its flag is raised, even if the assigned value is
			// null.
			if(this.CredentialsSet)
				WriteRelatedDTO(context, writer, "Credentials", Credentials);
			CustomWriteXml(context, writer);
		}
	}
}
