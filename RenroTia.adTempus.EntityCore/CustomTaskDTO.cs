/*
 * Carries a custom task's type identifier, format version, description, serialized definition and
 * a list of referenced object IDs to and from XML. Each property setter raises a matching Set
 * flag. TryReadXml raises the flag for every element it reads, and WriteXml writes only flagged
 * values, so an element missing on input is also left out on output. Reading goes to the base
 * class first, then to the four named elements, then to CustomReadXml for ReferencedObjects.
 * Writing emits the base content, then the four values, then the list.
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
	public class CustomTaskDTO : TaskDTO, IXmlSerializable
	{
		#region Fields
		private string				m_CustomObjectTypeID;
		/// <summary>
		/// Each public Set flag turns true when its value is assigned through the property or read
		/// from XML, and WriteXml tests it before writing the element.
		/// </summary>
		public bool				CustomObjectTypeIDSet;
		private int				m_CustomObjectVersion;
		public bool				CustomObjectVersionSet;
		private string				m_CustomObjectDescription;
		public bool				CustomObjectDescriptionSet;
		private string				m_SerializedCustomObjectDefinition;
		public bool				SerializedCustomObjectDefinitionSet;
		#endregion
		
		#region Public fields
		/// <summary>
		/// Stays null unless it is assigned or read, and while null CustomWriteXml writes no
		/// ReferencedObjects element.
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
			// The flag is raised whatever the value is, so assigning null still marks the value as
			// set and WriteXml passes null on to XmlUtil.WriteValue.
			set { m_CustomObjectTypeID = value; CustomObjectTypeIDSet = true; }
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
		#endregion

		#region Construction and destruction
		public CustomTaskDTO()
		{
		}

		public override string ClassKeyName { get { return @"CustomTask"; } }

		#region class_ID (ClassID CID)
		///<summary>
		///Public accessor for class ID. Overrides Marshallable.CID.
		///</summary>
		[IgnoreDataMember]
		[XmlIgnore]
		public override ClassID CID { get { return ClassID.CustomTask; } }
		#endregion

		#endregion

		#region Protected methods
		/// <summary>
		/// Returns true when the current element was consumed. The base class is asked first, so an
		/// element name it handles never reaches the cases below.
		/// </summary>
		protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
		{
			if (base.TryReadXml(context, reader))
				return true;

			switch (reader.LocalName)
			{
				case "CustomObjectTypeID":
					m_CustomObjectTypeID = XmlUtil.ReadValue(reader, CustomObjectTypeID);
					// Assigns the field and raises the flag directly, which has the same effect as
					// going through the property setter.
					CustomObjectTypeIDSet = true;
					return true;
				case "CustomObjectVersion":
					m_CustomObjectVersion = XmlUtil.ReadValue(reader, CustomObjectVersion);
					CustomObjectVersionSet = true;
					return true;
				case "CustomObjectDescription":
					m_CustomObjectDescription = XmlUtil.ReadValue(reader, CustomObjectDescription);
					CustomObjectDescriptionSet = true;
					return true;
				case "SerializedCustomObjectDefinition":
					m_SerializedCustomObjectDefinition = XmlUtil.ReadValue(reader, SerializedCustomObjectDefinition);
					SerializedCustomObjectDefinitionSet = true;
					return true;
			}

			// Unmatched names fall through to CustomReadXml, whose result tells the caller whether
			// any level recognised the element.
			return CustomReadXml(context, reader);
		}

		public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
		{
			// An object already recorded in this context's written set is emitted only as a ref
			// attribute holding its UniqueID, so it is written in full once per pass.
			if (context.WrittenObjects.Contains(this))
			{
				writer.WriteAttributeString(@"ref", UniqueID.ToString());
				return;
			}

			base.WriteXml(context, writer);

			// For a reference-only DTO, writing stops after the base content, and neither these
			// values nor ReferencedObjects are emitted.
			if (IsReference)
				return;

			// The order of these calls fixes the order of the elements in the output: type ID,
			// version, description, definition.
			if (CustomObjectTypeIDSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "CustomObjectTypeID", CustomObjectTypeID);
			if (CustomObjectVersionSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "CustomObjectVersion", CustomObjectVersion);
			if (CustomObjectDescriptionSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "CustomObjectDescription", CustomObjectDescription);
			if (SerializedCustomObjectDefinitionSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "SerializedCustomObjectDefinition", SerializedCustomObjectDefinition);

			// Runs last, so the ReferencedObjects list follows the four values.
			CustomWriteXml(context, writer);
		}

		protected override bool CustomReadXml(DTOSerializationContext context, XmlReader reader)
		{
			if (reader.LocalName == "ReferencedObjects")
			{
				// Replaces any list already held rather than appending to it.
				ReferencedObjects = XmlUtil.ReadList<OID>(reader);
				return true;
			}

			return base.CustomReadXml(context, reader);
		}

		protected override void CustomWriteXml(DTOSerializationContext context, XmlWriter writer)
		{
			// Base custom content is written before ReferencedObjects.
			base.CustomWriteXml(context, writer);

			if (ReferencedObjects != null)
				XmlUtil.WriteList<OID>(writer, "ReferencedObjects", ReferencedObjects);
		}
		#endregion
	}
}
