/*
 * Carries a custom trigger's type identifier, description, serialized definition, format version
 * and a list of referenced object IDs to and from XML. Each setter, and each element read in
 * TryReadXml, raises a Set flag. WriteXml consults those flags, so only values that were assigned
 * or read get written back. Reading tries the base class, then the four named elements, then
 * CustomReadXml for ReferencedObjects. Writing emits the base content, the flagged values, and
 * finally the list.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using System.Linq;
using System.Runtime.Serialization;

using RenroTia;

using RenroTia.adTempus.Shared;

using RenroTia.adTempus.Resources;

using Path = System.IO.Path;

namespace RenroTia.adTempus.EntityCore
{
	public class CustomTriggerDTO : TriggerDTO, IXmlSerializable
	{
		#region Fields
		private string				m_CustomObjectTypeID;
		/// <summary>
		/// Public flags that WriteXml checks. They become true on assignment or on reading the
		/// element, and nothing in this class clears them.
		/// </summary>
		public bool				CustomObjectTypeIDSet;
		private string				m_CustomObjectDescription;
		public bool				CustomObjectDescriptionSet;
		private string				m_SerializedCustomObjectDefinition;
		public bool				SerializedCustomObjectDefinitionSet;
		private int				m_CustomObjectVersion;
		public bool				CustomObjectVersionSet;
		#endregion
		
		#region Public fields
		/// <summary>
		/// When null, no ReferencedObjects element is written.
		/// </summary>
		public List<OID>				ReferencedObjects;
		#endregion

		#region Public properties
		/// <summary>
		/// Identifies the type of the object instance represented by this 
		/// DTO. The object type must be of an object previously 
		/// registered via Engine::RegisterCustomObjectType.
		/// </summary>
		public string CustomObjectTypeID
		{
			get { return m_CustomObjectTypeID; }
			// Assigning null still raises the flag, so a null value counts as set.
			set { m_CustomObjectTypeID = value; CustomObjectTypeIDSet = true; }
		}
		/// <summary>
		/// Optional descriptive text entered by the user (e.g. in adStudio).
		/// </summary>
		public string CustomObjectDescription
		{
			get { return m_CustomObjectDescription; }
			set { m_CustomObjectDescription = value; CustomObjectDescriptionSet = true; }
		}
		public string SerializedCustomObjectDefinition
		{
			get { return m_SerializedCustomObjectDefinition; }
			set
			{
				m_SerializedCustomObjectDefinition = value;
				SerializedCustomObjectDefinitionSet = true;
			}
		}
		/// <summary>
		/// Version number of the serialization format in which the custom 
		/// data of this object is being stored.
		/// </summary>
		public int CustomObjectVersion
		{
			get { return m_CustomObjectVersion; }
			set { m_CustomObjectVersion = value; CustomObjectVersionSet = true; }
		}
		#endregion

		#region Construction and destruction
		public CustomTriggerDTO()
		{
		}

		public override string ClassKeyName { get { return @"CustomTrigger"; } }

		#region class_ID (ClassID CID)
		///<summary>
		///Public accessor for class ID. Overrides Marshallable.CID.
		///</summary>
		[IgnoreDataMember]
		[XmlIgnore]
		public override ClassID CID { get { return ClassID.CustomTrigger; } }
		#endregion

		#endregion

		#region Protected methods
		/// <summary>
		/// The base class gets first claim on each element, and a true result means the element was
		/// consumed.
		/// </summary>
		protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
		{
			if (base.TryReadXml(context, reader))
				return true;

			switch (reader.LocalName)
			{
				case "CustomObjectTypeID":
					m_CustomObjectTypeID = XmlUtil.ReadValue(reader, CustomObjectTypeID);
					// Raises the flag directly because the field is assigned without the setter.
					CustomObjectTypeIDSet = true;
					return true;
				case "CustomObjectDescription":
					m_CustomObjectDescription = XmlUtil.ReadValue(reader, CustomObjectDescription);
					CustomObjectDescriptionSet = true;
					return true;
				case "SerializedCustomObjectDefinition":
					m_SerializedCustomObjectDefinition = XmlUtil.ReadValue(reader, SerializedCustomObjectDefinition);
					SerializedCustomObjectDefinitionSet = true;
					return true;
				case "CustomObjectVersion":
					m_CustomObjectVersion = XmlUtil.ReadValue(reader, CustomObjectVersion);
					CustomObjectVersionSet = true;
					return true;
			}

			// CustomReadXml handles ReferencedObjects and otherwise defers to the base class's
			// custom reader.
			return CustomReadXml(context, reader);
		}

		public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
		{
			// A DTO already written in this context becomes a ref attribute carrying its UniqueID
			// instead of a full copy.
			if (context.WrittenObjects.Contains(this))
			{
				writer.WriteAttributeString(@"ref", UniqueID.ToString());
				return;
			}

			base.WriteXml(context, writer);

			// Reference-only DTOs end after the base content, with no trigger values or list.
			if (IsReference)
				return;

			// Elements come out in this order: type ID, description, definition, version. This
			// differs from the order the task DTO uses.
			if (CustomObjectTypeIDSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "CustomObjectTypeID", CustomObjectTypeID);
			if (CustomObjectDescriptionSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "CustomObjectDescription", CustomObjectDescription);
			if (SerializedCustomObjectDefinitionSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "SerializedCustomObjectDefinition", SerializedCustomObjectDefinition);
			if (CustomObjectVersionSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "CustomObjectVersion", CustomObjectVersion);

			// Appends ReferencedObjects after the flagged values.
			CustomWriteXml(context, writer);
		}

		protected override bool CustomReadXml(DTOSerializationContext context, XmlReader reader)
		{
			if (reader.LocalName == "ReferencedObjects")
			{
				// Overwrites any list already held.
				ReferencedObjects = XmlUtil.ReadList<OID>(reader);
				return true;
			}

			return base.CustomReadXml(context, reader);
		}

		protected override void CustomWriteXml(DTOSerializationContext context, XmlWriter writer)
		{
			// Base custom content precedes the list.
			base.CustomWriteXml(context, writer);

			if (ReferencedObjects != null)
				XmlUtil.WriteList<OID>(writer, "ReferencedObjects", ReferencedObjects);
		}
		#endregion
	}
}
