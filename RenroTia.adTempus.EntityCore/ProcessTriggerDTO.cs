/*
 * Carries a process-based trigger's settings (trigger options, a memory threshold and a collection
 * of process entries) and reads and writes them as XML elements. Each property setter raises a
 * matching public Set flag, and WriteXml writes only the fields whose flag is raised, so values
 * never assigned are left out of the output. TryReadXml lets the base class handle an element
 * first. It then matches the element's local name here and passes anything else to CustomReadXml.
 */
using System.Runtime.Serialization;
using System.Xml;
using System.Xml.Serialization;

using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
	public class ProcessTriggerDTO : TriggerDTO, IXmlSerializable
	{
		private ProcessTriggerOptions m_TriggerOptions;
		public bool TriggerOptionsSet;
		private int m_MemoryThreshold;
		public bool MemoryThresholdSet;

		public ProcessTriggerOptions TriggerOptions
		{
			get { return m_TriggerOptions; }
			set { m_TriggerOptions = value; TriggerOptionsSet = true; }
		}
		public int MemoryThreshold
		{
			get { return m_MemoryThreshold; }
			set { m_MemoryThreshold = value; MemoryThresholdSet = true; }
		}
		public ProcessTriggerDTO() : base()
		{
		}

		public override string ClassKeyName
		{
			get { return "ProcessTrigger"; }
		}

		[IgnoreDataMember]
		[XmlIgnore()]
		public override ClassID CID => ClassID.ProcessTrigger;
        private DTOCollection<ProcessTriggerProcessDTO> m_Processes;
		public bool ProcessesSet;
        public DTOCollection<ProcessTriggerProcessDTO> Processes
        {
			// Reading Processes while it is null creates an empty collection and raises
			// ProcessesSet, so even a read-only access makes WriteXml emit a Processes element for
			// the empty collection.
			get { if (m_Processes == null) { m_Processes = new DTOCollection<ProcessTriggerProcessDTO>(); ProcessesSet = true; } return m_Processes; }
			set { m_Processes = value; ProcessesSet = true; }
        }

        protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
		{
			if (base.TryReadXml(context, reader)) return true;
			switch (reader.LocalName)
			{
				case "TriggerOptions": m_TriggerOptions = XmlUtil.ReadValue<ProcessTriggerOptions>(reader, TriggerOptions); TriggerOptionsSet = true; return true;
				case "MemoryThreshold": m_MemoryThreshold = XmlUtil.ReadValue(reader, MemoryThreshold); MemoryThresholdSet = true; return true;
				case "Processes": ReadRelatedCollection(context, reader, "Processes", out m_Processes, out ProcessesSet); return true;
				default: return CustomReadXml(context, reader);
			}
		}
		public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
		{
			// An object already in WrittenObjects is written as only a ref attribute holding its
			// UniqueID, so an object met twice in one write has its fields serialized once.
			if (context.WrittenObjects.Contains(this)) { writer.WriteAttributeString("ref", UniqueID.ToString()); return; }
			base.WriteXml(context, writer);
			if (IsReference) return;

			if (TriggerOptionsSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "TriggerOptions", TriggerOptions);
			if (MemoryThresholdSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "MemoryThreshold", MemoryThreshold);
			if (ProcessesSet) WriteRelatedCollection(context, writer, "Processes", Processes);
			CustomWriteXml(context, writer);
		}
	}
}
