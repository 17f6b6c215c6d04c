/*
 * Custom XML form of one import result. The result enum is written as a result attribute on the
 * enclosing element, followed by an Object child holding the imported DTO and an optional Messages
 * child whose text is a data-contract-serialized MessageCollection. The parameterless overloads
 * create a fresh DTOSerializationContext and delegate.
 */
using System;
using RenroTia.adTempus.EntityCore;
using RenroTia.adTempus.Shared;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace RenroTia.adTempus.Transport
{
	public sealed class ObjectImportResult : IXmlSerializable
	{
		public ADTObjectDTO		ImportedObject;
		public MessageCollection Messages;
		public ImportResult		ImportResult;

		public XmlSchema GetSchema()
		{
			return null;
		}

		public void ReadXml(XmlReader reader)
		{
			ReadXml(new DTOSerializationContext(), reader);
		}

		public void ReadXml(DTOSerializationContext context, XmlReader reader)
		{
			// If the result attribute is missing, Enum.Parse gets an empty string and throws.
			ImportResult = (ImportResult) Enum.Parse(typeof (ImportResult), reader.GetAttribute("result") ?? "");
			// Moves from the wrapper element to its first child, which must be Object.
			reader.Read();
			if (reader.IsStartElement("Object", ""))
			{
				ImportedObject = DTOBase.ReadRelatedDTO(context, reader) as ADTObjectDTO;
			}
			else
				throw new Exception("Invalid XML: missing Object element");

			if (reader.LocalName == "Messages" && reader.IsEmptyElement == false)
			{
				string serializedDTO = reader.ReadElementContentAsString();
				Messages = SerializationUtility.DataContractDeserialize<MessageCollection>(serializedDTO);
			}
			// Messages is written only when it is non-empty, so its absence reads back as an empty
			// collection.
			if (Messages == null)
				Messages = new MessageCollection();

			// Skips any remaining children up to the wrapper's end tag and consumes that tag,
			// leaving the reader on the next sibling.
			while (reader.EOF == false)
			{
				if (reader.NodeType == XmlNodeType.EndElement)
				{
					reader.Read();
					break;
				}
				XmlUtil.SkipCurrentElement(reader);
			}
		}

		public void WriteXml(XmlWriter writer)
		{
			WriteXml(new DTOSerializationContext(), writer);
		}

		public void WriteXml(DTOSerializationContext context, XmlWriter writer)
		{
			writer.WriteAttributeString("result", ImportResult.ToString());
			writer.WriteStartElement("Object","");
			// ImportedObject must be set; unlike Messages, it is not checked for null.
			ImportedObject.WriteXml(context, writer);
			writer.WriteEndElement();
			if (Messages != null && Messages.Count > 0)
				writer.WriteElementString("Messages", SerializationUtility.DataContractSerialize(Messages));
		}
	}
}
