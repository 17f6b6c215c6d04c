/*
 * Holds one process name for a process trigger's Processes collection and moves it to and from XML
 * the same way its sibling classes do. The base class reads first, then ProcessName is matched by
 * element name, and WriteXml emits the name only when ProcessNameSet is true.
 */
using System.Xml;
using System.Xml.Serialization;

using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
	public class ProcessTriggerProcessDTO : DTOBase, IXmlSerializable
	{
		private string m_ProcessName;
		public bool ProcessNameSet;

		public string ProcessName
		{
			get { return m_ProcessName; }
			set { m_ProcessName = value; ProcessNameSet = true; }
		}
		public ProcessTriggerProcessDTO() : base()
		{
		}

		public override string ClassKeyName
		{
			get { return "ProcessTriggerProcess"; }
		}

		protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
		{
			if (base.TryReadXml(context, reader)) return true;
			switch (reader.LocalName)
			{
				case "ProcessName": m_ProcessName = XmlUtil.ReadValue(reader, ProcessName); ProcessNameSet = true; return true;
				default: return CustomReadXml(context, reader);
			}
		}
		public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
		{
			if (context.WrittenObjects.Contains(this)) { writer.WriteAttributeString("ref", UniqueID.ToString()); return; }
			base.WriteXml(context, writer);
			// When IsReference is true, only what the base class wrote is kept, and ProcessName
			// and any custom content are skipped.
			if (IsReference) return;

			if (ProcessNameSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "ProcessName", ProcessName);
			CustomWriteXml(context, writer);
		}
	}
}
