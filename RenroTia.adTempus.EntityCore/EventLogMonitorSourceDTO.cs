/*
 * Holds one source name for an event-log monitor and moves it to and from XML. It follows the same
 * pattern as the monitor: SourceName has a Set flag, the reader tries the base class before its
 * own element, and the writer emits SourceName only when the flag is raised.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
	public class EventLogMonitorSourceDTO : DTOBase, IXmlSerializable
	{
		private string m_SourceName;
		public bool SourceNameSet;
		public string SourceName
		{
			get { return m_SourceName; }
			set
			{
				m_SourceName = value;
				SourceNameSet = true;
			}
		}

		public EventLogMonitorSourceDTO()
		{
		}

		public override string ClassKeyName
		{
			get
			{
				return @"EventLogMonitorSource";
			}
		}

		protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
		{
			if (base.TryReadXml(context, reader))
				return true;
			switch (reader.LocalName)
			{
				case @"SourceName":
					 m_SourceName = XmlUtil.ReadValue(reader, SourceName);
					SourceNameSet = true;
					break;
				default:
					return CustomReadXml(context, reader);
			}
			return true;
		}

		public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
		{
			// An object already written in this pass becomes only a ref attribute carrying its
			// UniqueID.
			if (context.WrittenObjects.Contains(this))
			{
				writer.WriteAttributeString("ref", UniqueID.ToString());
				return;
			}
			base.WriteXml(context, writer);
			if (IsReference)
				return;
			if (SourceNameSet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "SourceName", SourceName);
			CustomWriteXml(context, writer);
		}
	}
}
