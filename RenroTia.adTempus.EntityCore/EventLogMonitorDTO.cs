/*
 * Carries the settings of an event-log monitor trigger and moves them to and from XML, writing
 * only the values that have been assigned. Each value field is paired with a public Set flag,
 * which is raised by its property setter or by the XML reader. WriteXml checks each flag before
 * writing, so an unset value is left out rather than written as its default. TryReadXml handles
 * one element per call: the base class is tried first, then the known element names, then
 * CustomReadXml.
 */
using System;
using System.Runtime.Serialization;
using System.Xml;
using System.Xml.Serialization;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
	public class EventLogMonitorDTO : TriggerDTO, IXmlSerializable
	{
		private EventLogMonitorOptions m_TriggerOptions;
		/// <summary>
		/// Public, so callers can raise or clear it directly. While it is false, WriteXml leaves
		/// the TriggerOptions element out even if the field holds a value.
		/// </summary>
		public bool TriggerOptionsSet;

		private int m_EventTypes;
		public bool EventTypesSet;

		private int m_Category;
		public bool CategorySet;

		private string m_IncludeEvents;
		public bool IncludeEventsSet;

		private string m_ExcludeEvents;
		public bool ExcludeEventsSet;

		private string m_LogName;
		public bool LogNameSet;

		private string m_MessageMatches;
		public bool MessageMatchesSet;

		public EventLogMonitorOptions TriggerOptions
		{
			get { return m_TriggerOptions; }
			set
			{
				m_TriggerOptions = value;
				TriggerOptionsSet = true;
			}
		}

		/// <summary>
		/// Assigning 0 still raises EventTypesSet, so an explicit zero is written. A property that
		/// was never assigned also reads as 0 but is omitted.
		/// </summary>
		public int EventTypes
		{
			get { return m_EventTypes; }
			set
			{
				m_EventTypes = value;
				EventTypesSet = true;
			}
		}

		public int Category
		{
			get { return m_Category; }
			set
			{
				m_Category = value;
				CategorySet = true;
			}
		}

		public string IncludeEvents
		{
			get { return m_IncludeEvents; }
			set
			{
				m_IncludeEvents = value;
				IncludeEventsSet = true;
			}
		}

		public string ExcludeEvents
		{
			get { return m_ExcludeEvents; }
			set
			{
				m_ExcludeEvents = value;
				ExcludeEventsSet = true;
			}
		}

		public string LogName
		{
			get { return m_LogName; }
			set
			{
				m_LogName = value;
				LogNameSet = true;
			}
		}

		public string MessageMatches
		{
			get { return m_MessageMatches; }
			set
			{
				m_MessageMatches = value;
				MessageMatchesSet = true;
			}
		}

		public EventLogMonitorDTO()
		{
		}

		public override string ClassKeyName
		{
			get
			{
				return @"EventLogMonitor";
			}
		}

		/// <summary>
		/// Marked so that DataContract and XmlSerializer output leave it out; the type itself fixes
		/// the class identity.
		/// </summary>
		[IgnoreDataMember, XmlIgnore]
		public override ClassID CID
		{
			get { return ClassID.EventLogMonitor; }
		}

		private DTOCollection<EventLogMonitorSourceDTO> m_Sources;
		public bool SourcesSet;
		/// <summary>
		/// Reading this property on a fresh object creates an empty collection and raises
		/// SourcesSet. So a read-only access is enough to make WriteXml emit an empty Sources
		/// element.
		/// </summary>
		public DTOCollection<EventLogMonitorSourceDTO> Sources
		{
			get
			{
				if (m_Sources == null)
				{
					m_Sources = new DTOCollection<EventLogMonitorSourceDTO>();
					SourcesSet = true;
				}
				return m_Sources;
			}
			set
			{
				m_Sources = value;
				SourcesSet = true;
			}
		}

		/// <summary>
		/// Returns true when the current element was consumed. Known names assign the backing
		/// fields directly and raise their flags, which has the same effect as calling the setters.
		/// </summary>
		protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
		{
			if (base.TryReadXml(context, reader))
				return true;
			switch (reader.LocalName)
			{
				case @"TriggerOptions":
					 m_TriggerOptions = XmlUtil.ReadValue<EventLogMonitorOptions>(reader, TriggerOptions);
					TriggerOptionsSet = true;
					break;
				case @"EventTypes":
					 m_EventTypes = XmlUtil.ReadValue(reader, EventTypes);
					EventTypesSet = true;
					break;
				case @"Category":
					 m_Category = XmlUtil.ReadValue(reader, Category);
					CategorySet = true;
					break;
				case @"IncludeEvents":
					 m_IncludeEvents = XmlUtil.ReadValue(reader, IncludeEvents);
					IncludeEventsSet = true;
					break;
				case @"ExcludeEvents":
					 m_ExcludeEvents = XmlUtil.ReadValue(reader, ExcludeEvents);
					ExcludeEventsSet = true;
					break;
				case @"LogName":
					 m_LogName = XmlUtil.ReadValue(reader, LogName);
					LogNameSet = true;
					break;
				case @"MessageMatches":
					 m_MessageMatches = XmlUtil.ReadValue(reader, MessageMatches);
					MessageMatchesSet = true;
					break;
				case @"Sources":
					ReadRelatedCollection(context, reader, "Sources", out m_Sources, out SourcesSet);
					return true;
				default:
					// Names not matched here go to CustomReadXml, and its result decides whether
					// the element counts as handled.
					return CustomReadXml(context, reader);
			}
			return true;
		}

		public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
		{
			// An object already written in this pass is emitted only as a ref attribute holding
			// its UniqueID. This way an object reached twice in the graph has its body written
			// once.
			if (context.WrittenObjects.Contains(this))
			{
				writer.WriteAttributeString("ref", UniqueID.ToString());
				return;
			}
			base.WriteXml(context, writer);
			// A reference-only object stops after the base part and writes none of its own fields.
			if (IsReference)
				return;
			if (TriggerOptionsSet)
				XmlUtil.WriteValue<EventLogMonitorOptions>(writer, TargetDTOVersion, "TriggerOptions", TriggerOptions);
			if (EventTypesSet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "EventTypes", EventTypes);
			if (CategorySet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "Category", Category);
			if (IncludeEventsSet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "IncludeEvents", IncludeEvents);
			if (ExcludeEventsSet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "ExcludeEvents", ExcludeEvents);
			if (LogNameSet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "LogName", LogName);
			if (MessageMatchesSet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "MessageMatches", MessageMatches);
			// The flag is checked before Sources is touched, so writing does not itself trigger
			// the lazy creation in the getter.
			if (SourcesSet)
				WriteRelatedCollection(context, writer, "Sources", Sources);
			CustomWriteXml(context, writer);
		}
	}
}
