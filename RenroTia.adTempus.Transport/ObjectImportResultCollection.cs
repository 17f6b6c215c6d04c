/*
 * List of ObjectImportResult that writes each entry inside an item element and reads the entries
 * back in order, sharing one DTOSerializationContext across all of them.
 */
using System.Collections.Generic;
using RenroTia.adTempus.EntityCore;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace RenroTia.adTempus.Transport
{
	public sealed class ObjectImportResultCollection : List<ObjectImportResult>, IXmlSerializable
	{
		public XmlSchema GetSchema()
		{
			return null;
		}

		public void WriteXml(XmlWriter writer)
		{
			WriteXml(new DTOSerializationContext(), writer);
		}

		public void ReadXml(XmlReader reader)
		{
			ReadXml(new DTOSerializationContext(), reader);
		}

		public void WriteXml(DTOSerializationContext context, XmlWriter writer)
		{
			for (int i = 0; i < Count; ++i)
			{
				ObjectImportResult impResult = this[i];

				// The item element is the wrapper that receives the result attribute written by
				// ObjectImportResult.
				writer.WriteStartElement("item");
				impResult.WriteXml(context, writer);
				writer.WriteEndElement();
			}
		}

		public void ReadXml(DTOSerializationContext context, XmlReader reader)
		{
			// An empty wrapper has no end tag, so once it is consumed there is nothing more to
			// read.
			bool	empty = reader.IsEmptyElement;
			reader.Read();
			if (empty)
				return;
			while (reader.EOF == false)
			{
				// Every child start element is read as an import result, whatever its name. Each
				// ReadXml consumes its own end tag, so the first non-start node is the wrapper's
				// end tag, which is consumed before the loop stops.
				if (reader.IsStartElement())
				{
					ObjectImportResult	impResult = new ObjectImportResult();	
					impResult.ReadXml(context, reader);
					this.Add(impResult);
				} else
				{
					reader.Read();
					break;
				}
			}
		}
	}
}
