/*
 * Carries a login's Windows SID, password hash, enabled state and login type on top of the
 * SecurityEntityDTO base, with XML read and write support. Each setter raises a matching Set flag,
 * and WriteXml writes only the flagged values after the base class's output. TryReadXml lets the
 * base class claim an element before matching these four names.
 */
using System;
using System.Xml;

using System.Security.Cryptography;
using System.Xml.Serialization;


using RenroTia.adTempus.Shared;



namespace RenroTia.adTempus.EntityCore
{
	public class SecurityLoginDTO : SecurityEntityDTO, IXmlSerializable
	{
		#region Memebers

		private string m_WindowsSid;
		public bool WindowsSidSet;

		/// <summary>
		/// Holds the hash as text. WriteXml writes it whenever PasswordHashSet is true, so a DTO
		/// that never assigned it sends no PasswordHash element.
		/// </summary>
		private string m_PasswordHash;
		public bool PasswordHashSet;

		private bool m_Enabled;
		public bool EnabledSet;

		/// <summary>
		/// An enum, not nullable: an unset value reads as the enum default, and only LoginTypeSet
		/// shows that it was never given.
		/// </summary>
		private LoginType m_LoginType;
		public bool LoginTypeSet;

		public bool PasswordHashHasValue = false;

		public string WindowsSid
		{
			get
			{
				return m_WindowsSid;
			}
			set
			{
				m_WindowsSid = value;
				WindowsSidSet = true;
			}
		}

		public string PasswordHash
		{
			get
			{
				return m_PasswordHash;
			}
			set
			{
				m_PasswordHash = value;
				PasswordHashSet = true;
			}
		}

		public bool Enabled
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

		public LoginType LoginType
		{
			get
			{
				return m_LoginType;
			}
			set
			{
				m_LoginType = value;
				LoginTypeSet = true;
			}
		}


		#endregion

		#region Constructors

		public SecurityLoginDTO() : base () {}

		#endregion

		#region DTO Identity

		public override string ClassKeyName
		{
			get
			{
				return "SecurityLogin";
			}
		}

		[System.Runtime.Serialization.IgnoreDataMember]
		[System.Xml.Serialization.XmlIgnore]
		public override ClassID CID
		{
			get
			{
				return ClassID.SecurityLogin;
			}
		}

		#endregion

		#region Serialization

		protected override bool TryReadXml(DTOSerializationContext context, System.Xml.XmlReader reader)
		{
			if (base.TryReadXml(context, reader))
			{
				return true;
			}

			switch (reader.LocalName)
			{
				case "WindowsSid":
					m_WindowsSid = XmlUtil.ReadValue(reader, WindowsSid);
					WindowsSidSet = true;
					return true;
				case "PasswordHash":
					m_PasswordHash = XmlUtil.ReadValue(reader, PasswordHash);
					PasswordHashSet = true;
					return true;
				case "Enabled":
					m_Enabled = XmlUtil.ReadValue(reader, Enabled);
					EnabledSet = true;
					return true;
				case "LoginType":
					// LoginType passes an explicit type argument; the string and bool cases infer
					// theirs from the current value.
					m_LoginType = XmlUtil.ReadValue<LoginType>(reader, LoginType);
					LoginTypeSet = true;
					return true;
				
			}
			return CustomReadXml(context, reader);
		}

		public override void WriteXml(DTOSerializationContext context, System.Xml.XmlWriter writer)
		{
			// A login already in context.WrittenObjects is written as a ref attribute with its
			// UniqueID and nothing more.
			if (context.WrittenObjects.Contains(this))
			{
				writer.WriteAttributeString("ref", UniqueID.ToString());
				return;
			}

			base.WriteXml(context, writer);

			// When IsReference is true, only the base class's output remains; none of the four
			// values are written and CustomWriteXml is not called.
			if (IsReference)
			{
				return;
			}

			if (WindowsSidSet)
			{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "WindowsSid", WindowsSid);
			}
			if (PasswordHashSet)
			{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "PasswordHash", PasswordHash);
			}
			if (EnabledSet)
			{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "Enabled", Enabled);
			}
			if (LoginTypeSet)
			{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "LoginType", LoginType);
			}
			CustomWriteXml(context, writer);
		}

		#endregion

	}
}
