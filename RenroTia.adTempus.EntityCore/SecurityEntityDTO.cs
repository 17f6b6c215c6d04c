/*
 * Holds a security entity's system flag, name, permission entries and roles, and moves them to and
 * from XML. Each value has a public Set flag that its setter raises, and WriteXml writes only the
 * values whose flag is raised, so unset values are left out. TryReadXml offers each element to the
 * base class first, then matches the four element names here, and passes anything else to
 * CustomReadXml. Both reading and writing handle the base fields before these.
 */
using System;
using System.Xml;

using System.Security.Cryptography;
using System.Xml.Serialization;


using RenroTia.adTempus.Shared;



namespace RenroTia.adTempus.EntityCore
{
	/// <summary>
	/// Abstract base for security entities. Its fields are written after ADTObjectDTO's fields and
	/// before the fields of a subclass.
	/// </summary>
	public abstract class SecurityEntityDTO : ADTObjectDTO, IXmlSerializable
	{
		#region Memebers

		private bool m_IsSystem;
		/// <summary>
		/// The Set flags are public fields, so a caller can clear one to drop a value from the
		/// output without changing the value.
		/// </summary>
		public bool IsSystemSet;

		private string m_Name;
		public bool NameSet;

		private DTOCollection<AccessControlEntryDTO> m_PermissionsForEntity;
		public bool PermissionsForEntitySet;

		private DTOCollection<SecurityRoleDTO> m_Roles;
		public bool RolesSet;

		public bool IsSystem
		{
			get
			{
				return m_IsSystem;
			}
			set
			{
				m_IsSystem = value;
				IsSystemSet = true;
			}
		}

		public string Name
		{
			get
			{
				return m_Name;
			}
			set
			{
				m_Name = value;
				NameSet = true;
			}
		}


		#endregion

		#region Constructors

		public SecurityEntityDTO() : base () {}

		#endregion

		#region DTO Identity

		public override string ClassKeyName
		{
			get
			{
				return "SecurityEntity";
			}
		}

		#endregion

		#region Relationship Properties

		/// <summary>
		/// Reading either collection while it is null creates an empty one and marks it as set, so
		/// it will be serialized as an empty element.
		/// </summary>
		public DTOCollection<AccessControlEntryDTO> PermissionsForEntity
		{
			get
			{
				if (m_PermissionsForEntity == null)
				{
					m_PermissionsForEntity = new DTOCollection<AccessControlEntryDTO>();
					PermissionsForEntitySet = true;
				}

				return m_PermissionsForEntity;
			}
			set
			{
				m_PermissionsForEntity = value;
				PermissionsForEntitySet = true;
			}
		}

		public DTOCollection<SecurityRoleDTO> Roles
		{
			get
			{
				if (m_Roles == null)
				{
					m_Roles = new DTOCollection<SecurityRoleDTO>();
					RolesSet = true;
				}

				return m_Roles;
			}
			set
			{
				m_Roles = value;
				RolesSet = true;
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
				case "IsSystem":
					m_IsSystem = XmlUtil.ReadValue(reader, IsSystem);
					IsSystemSet = true;
					return true;
				case "Name":
					m_Name = XmlUtil.ReadValue(reader, Name);
					NameSet = true;
					return true;
				case "PermissionsForEntity":
					// ReadRelatedCollection fills both the collection and its flag through out
					// parameters, so the flag's value comes from that helper, not from this
					// method.
					ReadRelatedCollection<AccessControlEntryDTO>(context, reader, "PermissionsForEntity", out m_PermissionsForEntity, out PermissionsForEntitySet);
					return true;
				case "Roles":
					ReadRelatedCollection<SecurityRoleDTO>(context, reader, "Roles", out m_Roles, out RolesSet);
					return true;
				
			}
			// Elements that neither the base class nor this switch recognises go to CustomReadXml,
			// and its result tells the caller whether the element was consumed.
			return CustomReadXml(context, reader);
		}

		/// <summary>
		/// Subclasses call this through base.WriteXml. The WrittenObjects check here comes after
		/// the subclass has already made the same check.
		/// </summary>
		public override void WriteXml(DTOSerializationContext context, System.Xml.XmlWriter writer)
		{
			// An object already written in this context is written only as a ref attribute holding
			// its UniqueID, so a shared object's fields are written once.
			if (context.WrittenObjects.Contains(this))
			{
				writer.WriteAttributeString("ref", UniqueID.ToString());
				return;
			}

			base.WriteXml(context, writer);

			// When IsReference is true after the base fields are written, none of this class's
			// values follow.
			if (IsReference)
			{
				return;
			}

			if (IsSystemSet)
			{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "IsSystem", IsSystem);
			}
			if (NameSet)
			{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "Name", Name);
			}
			if (PermissionsForEntitySet)
			{
				// If null was assigned through the setter, the flag is still raised, and the
				// getter here replaces null with an empty collection, so an empty element is
				// written.
				WriteRelatedCollection<AccessControlEntryDTO>(context, writer, "PermissionsForEntity", PermissionsForEntity);
			}
			if (RolesSet)
			{
				WriteRelatedCollection<SecurityRoleDTO>(context, writer, "Roles", Roles);
			}
		}

		#endregion

	}
}
