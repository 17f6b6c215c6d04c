/*
 * Describes an exclusion period and moves it to and from XML. It holds a name, an enabled state, a
 * time zone, start and end times, four flags for the kinds of execution it covers, and an optional
 * related date criterion. Every value has a public Set flag raised by its setter or by the reader,
 * and WriteXml emits an element only when that flag is raised, so unset values are omitted rather
 * than written as defaults. Reading goes element by element: base class first, then the known
 * names, then CustomReadXml.
 */
using System;
using System.Runtime.Serialization;
using System.Xml;
using System.Xml.Serialization;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
	public class ExclusionPeriodDTO : ADTObjectDTO, IXmlSerializable
	{
		private string m_Name;
		public bool NameSet;

		private bool m_Enabled;
		public bool EnabledSet;

		private string m_TimeZoneID;
		public bool TimeZoneIDSet;

		/// <summary>
		/// If StartTimeSet is never raised, the field keeps DateTime's default and is not written.
		/// Only the flag tells an unset time apart from a real one.
		/// </summary>
		private DateTime m_StartTime;
		public bool StartTimeSet;

		private DateTime m_EndTime;
		public bool EndTimeSet;

		/// <summary>
		/// The four ApplyTo fields are independent bools. Nothing here requires any of them to be
		/// true or makes them exclusive of one another.
		/// </summary>
		private bool m_ApplyToScheduleTriggers;
		public bool ApplyToScheduleTriggersSet;

		private bool m_ApplyToNonScheduleTriggers;
		public bool ApplyToNonScheduleTriggersSet;

		private bool m_ApplyToChainedExecution;
		public bool ApplyToChainedExecutionSet;

		private bool m_ApplyToManualExecution;
		public bool ApplyToManualExecutionSet;

		public string Name
		{
			get { return m_Name; }
			set
			{
				m_Name = value;
				NameSet = true;
			}
		}

		public bool Enabled
		{
			get { return m_Enabled; }
			set
			{
				m_Enabled = value;
				EnabledSet = true;
			}
		}

		public string TimeZoneID
		{
			get { return m_TimeZoneID; }
			set
			{
				m_TimeZoneID = value;
				TimeZoneIDSet = true;
			}
		}

		public DateTime StartTime
		{
			get { return m_StartTime; }
			set
			{
				m_StartTime = value;
				StartTimeSet = true;
			}
		}

		public DateTime EndTime
		{
			get { return m_EndTime; }
			set
			{
				m_EndTime = value;
				EndTimeSet = true;
			}
		}

		public bool ApplyToScheduleTriggers
		{
			get { return m_ApplyToScheduleTriggers; }
			set
			{
				m_ApplyToScheduleTriggers = value;
				ApplyToScheduleTriggersSet = true;
			}
		}

		public bool ApplyToNonScheduleTriggers
		{
			get { return m_ApplyToNonScheduleTriggers; }
			set
			{
				m_ApplyToNonScheduleTriggers = value;
				ApplyToNonScheduleTriggersSet = true;
			}
		}

		public bool ApplyToChainedExecution
		{
			get { return m_ApplyToChainedExecution; }
			set
			{
				m_ApplyToChainedExecution = value;
				ApplyToChainedExecutionSet = true;
			}
		}

		public bool ApplyToManualExecution
		{
			get { return m_ApplyToManualExecution; }
			set
			{
				m_ApplyToManualExecution = value;
				ApplyToManualExecutionSet = true;
			}
		}

		public ExclusionPeriodDTO()
		{
		}

		public override string ClassKeyName
		{
			get
			{
				return @"ExclusionPeriod";
			}
		}

		/// <summary>
		/// Marked so that DataContract and XmlSerializer output leave it out; the type itself fixes
		/// the class identity.
		/// </summary>
		[IgnoreDataMember, XmlIgnore]
		public override ClassID CID
		{
			get { return ClassID.ExclusionPeriod; }
		}

		private DateCriterionDTO m_DateCriterion;
		public bool DateCriterionSet;
		/// <summary>
		/// This stays null until it is assigned or read from XML; unlike a lazily created
		/// collection, the getter creates nothing. Reading the property never raises
		/// DateCriterionSet.
		/// </summary>
		public DateCriterionDTO DateCriterion
		{
			get
			{
				return m_DateCriterion;
			}
			set
			{
				m_DateCriterion = value;
				DateCriterionSet = true;
			}
		}

		/// <summary>
		/// Returns true when the current element was consumed. Each known name assigns its backing
		/// field directly and raises its flag, matching what the setter would do.
		/// </summary>
		protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
		{
			if (base.TryReadXml(context, reader))
				return true;
			switch (reader.LocalName)
			{
				case @"Name":
					 m_Name = XmlUtil.ReadValue(reader, Name);
					NameSet = true;
					break;
				case @"Enabled":
					 m_Enabled = XmlUtil.ReadValue(reader, Enabled);
					EnabledSet = true;
					break;
				case @"TimeZoneID":
					 m_TimeZoneID = XmlUtil.ReadValue(reader, TimeZoneID);
					TimeZoneIDSet = true;
					break;
				case @"StartTime":
					 m_StartTime = XmlUtil.ReadValue(reader, StartTime);
					StartTimeSet = true;
					break;
				case @"EndTime":
					 m_EndTime = XmlUtil.ReadValue(reader, EndTime);
					EndTimeSet = true;
					break;
				case @"ApplyToScheduleTriggers":
					 m_ApplyToScheduleTriggers = XmlUtil.ReadValue(reader, ApplyToScheduleTriggers);
					ApplyToScheduleTriggersSet = true;
					break;
				case @"ApplyToNonScheduleTriggers":
					 m_ApplyToNonScheduleTriggers = XmlUtil.ReadValue(reader, ApplyToNonScheduleTriggers);
					ApplyToNonScheduleTriggersSet = true;
					break;
				case @"ApplyToChainedExecution":
					 m_ApplyToChainedExecution = XmlUtil.ReadValue(reader, ApplyToChainedExecution);
					ApplyToChainedExecutionSet = true;
					break;
				case @"ApplyToManualExecution":
					 m_ApplyToManualExecution = XmlUtil.ReadValue(reader, ApplyToManualExecution);
					ApplyToManualExecutionSet = true;
					break;
				case @"DateCriterion":
					// The base helper reads the related object and fills both the field and its
					// flag through out parameters.
					ReadRelatedDTO(context, reader, "DateCriterion", out m_DateCriterion, out DateCriterionSet);
					return true;
				default:
					// Names not matched here go to CustomReadXml, and its result is returned
					// unchanged.
					return CustomReadXml(context, reader);
			}
			return true;
		}

		public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
		{
			// An object already in WrittenObjects is written only as a ref attribute with its
			// UniqueID, and nothing else.
			if (context.WrittenObjects.Contains(this))
			{
				writer.WriteAttributeString("ref", UniqueID.ToString());
				return;
			}
			base.WriteXml(context, writer);
			// A reference-only object stops after the base part and skips its own values.
			if (IsReference)
				return;
			if (NameSet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "Name", Name);
			if (EnabledSet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "Enabled", Enabled);
			if (TimeZoneIDSet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "TimeZoneID", TimeZoneID);
			if (StartTimeSet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "StartTime", StartTime);
			if (EndTimeSet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "EndTime", EndTime);
			if (ApplyToScheduleTriggersSet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "ApplyToScheduleTriggers", ApplyToScheduleTriggers);
			if (ApplyToNonScheduleTriggersSet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "ApplyToNonScheduleTriggers", ApplyToNonScheduleTriggers);
			if (ApplyToChainedExecutionSet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "ApplyToChainedExecution", ApplyToChainedExecution);
			if (ApplyToManualExecutionSet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "ApplyToManualExecution", ApplyToManualExecution);
			// The related criterion is written after all the scalar values, through the base
			// helper rather than inline.
			if (DateCriterionSet)
				WriteRelatedDTO(context, writer, "DateCriterion", DateCriterion);
			CustomWriteXml(context, writer);
		}
	}
}
