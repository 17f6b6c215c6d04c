/*
 * Describes the link between a job queue and a remote agent, with its execution type, enabled
 * state, concurrency limit and priority, and moves it through XML. Every setter raises a public
 * Set flag that WriteXml checks, so only assigned values and related objects are written. The
 * related JobQueue and Agent go through ReadRelatedDTO and WriteRelatedDTO rather than the plain
 * value helpers. Reading writes straight into the backing fields and raises each flag by hand,
 * without going through the setters.
 */
using System.Runtime.Serialization;
using System.Xml;
using System.Xml.Serialization;

using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
	public class QueueAgentJoinDTO : ADTObjectDTO, IXmlSerializable
	{
		private RemoteAgentOptions m_ExecutionType;
		public bool ExecutionTypeSet;
		private bool m_Enabled;
		public bool EnabledSet;
		/// <summary>
		/// Null counts as an assigned value here: setting MaxConcurrentJobs or Priority to null
		/// still raises its flag, so the Set flag, not the null, tells an assigned value from an
		/// untouched one.
		/// </summary>
		private int? m_MaxConcurrentJobs;
		public bool MaxConcurrentJobsSet;
		private int? m_Priority;
		public bool PrioritySet;

		public RemoteAgentOptions ExecutionType
		{
			get { return m_ExecutionType; }
			set { m_ExecutionType = value; ExecutionTypeSet = true; }
		}
		public bool Enabled
		{
			get { return m_Enabled; }
			set { m_Enabled = value; EnabledSet = true; }
		}
		public int? MaxConcurrentJobs
		{
			get { return m_MaxConcurrentJobs; }
			set { m_MaxConcurrentJobs = value; MaxConcurrentJobsSet = true; }
		}
		public int? Priority
		{
			get { return m_Priority; }
			set { m_Priority = value; PrioritySet = true; }
		}
		public QueueAgentJoinDTO() : base()
		{
		}

		public override string ClassKeyName
		{
			get { return "QueueAgentJoin"; }
		}

		/// <summary>
		/// CID is a fixed per-class value, and these attributes exclude it from both data-contract
		/// and XmlSerializer serialization.
		/// </summary>
		[IgnoreDataMember]
		[XmlIgnore()]
		public override ClassID CID => ClassID.QueueAgentJoin;
        private JobQueueDTO m_JobQueue;
		public bool JobQueueSet;
        private RemoteAgentDTO m_Agent;
		public bool AgentSet;
        public JobQueueDTO JobQueue
        {
            get { return m_JobQueue; }
            set { m_JobQueue = value; JobQueueSet = true; }
        }
        public RemoteAgentDTO Agent
        {
            get { return m_Agent; }
            set { m_Agent = value; AgentSet = true; }
        }

        /// <summary>
        /// Element names that the base class accepts never reach this switch, because
        /// base.TryReadXml is asked first and a true result ends the method.
        /// </summary>
        protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
		{
			if (base.TryReadXml(context, reader)) return true;
			switch (reader.LocalName)
			{
				case "ExecutionType": m_ExecutionType = XmlUtil.ReadValue<RemoteAgentOptions>(reader, ExecutionType); ExecutionTypeSet = true; return true;
				case "Enabled": m_Enabled = XmlUtil.ReadValue(reader, Enabled); EnabledSet = true; return true;
				case "MaxConcurrentJobs": m_MaxConcurrentJobs = XmlUtil.ReadValue(reader, MaxConcurrentJobs); MaxConcurrentJobsSet = true; return true;
				case "Priority": m_Priority = XmlUtil.ReadValue(reader, Priority); PrioritySet = true; return true;
				case "JobQueue": ReadRelatedDTO(context, reader, "JobQueue", out m_JobQueue, out JobQueueSet); return true;
				case "Agent": ReadRelatedDTO(context, reader, "Agent", out m_Agent, out AgentSet); return true;
				default: return CustomReadXml(context, reader);
			}
		}
		public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
		{
			if (context.WrittenObjects.Contains(this)) { writer.WriteAttributeString("ref", UniqueID.ToString()); return; }
			base.WriteXml(context, writer);
			if (IsReference) return;

			if (ExecutionTypeSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "ExecutionType", ExecutionType);
			if (EnabledSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "Enabled", Enabled);
			if (MaxConcurrentJobsSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "MaxConcurrentJobs", MaxConcurrentJobs);
			if (PrioritySet) XmlUtil.WriteValue(writer, TargetDTOVersion, "Priority", Priority);
			if (JobQueueSet) WriteRelatedDTO(context, writer, "JobQueue", JobQueue);
			if (AgentSet) WriteRelatedDTO(context, writer, "Agent", Agent);
			// CustomWriteXml runs after all the generated elements, so any custom output follows
			// them.
			CustomWriteXml(context, writer);
		}
	}
}
