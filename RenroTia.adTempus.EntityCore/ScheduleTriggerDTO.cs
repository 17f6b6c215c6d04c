using System;

using System.Xml;
using System.Runtime.Serialization;
using System.Xml.Serialization;

using RenroTia.adTempus.Shared;
using RenroTia.adTempus.Resources;

namespace RenroTia.adTempus.EntityCore
{
    /// <summary>
    /// Represents a ScheduleTrigger
    /// </summary>
    public class ScheduleTriggerDTO : TriggerDTO, IXmlSerializable
    {
        /// <summary>
        /// Member names are the XML element names through nameof, so renaming one breaks existing
        /// XML.
        /// </summary>
        [DataContract]
        public enum	Keys
        {
            [EnumMember]
            ClockChangeBehavior,
            [EnumMember]
            HolidayTreatment,
            [EnumMember]
            TimeZoneRule,
            [EnumMember]
            ObserveDST,
            [EnumMember]
            TimeZoneOffset,
            [EnumMember]
            TimeZoneID,
            [EnumMember]
            Schedules,
            [EnumMember]
            Holidays,
        }

        /// <summary>
        /// Null and unset are separate states. Assigning null sets ClockChangeBehaviorSet, and the
        /// element is then written with no value.
        /// </summary>
        private Nullable<ClockChangeBehavior>	m_ClockChangeBehavior;
        /// <summary>Indicates whether the  ClockChangeBehavior property is set</summary>
        public bool	ClockChangeBehaviorSet;

        private HolidayTreatment	m_HolidayTreatment;
        /// <summary>Indicates whether the  HolidayTreatment property is set</summary>
        public bool		HolidayTreatmentSet;

        private TimeZoneRule	m_TimeZoneRule;
        /// <summary>Indicates whether the  TimeZoneRule property is set</summary>
        public bool		TimeZoneRuleSet;

        private Boolean 	m_ObserveDST;
        /// <summary>Indicates whether the  ObserveDST property is set</summary>
        public bool 	ObserveDSTSet;

        /// <summary>
        /// An unset TimeZoneOffset reads as 0. TimeZoneOffsetSet tells an explicit 0 apart from
        /// "not given".
        /// </summary>
        private Int32	m_TimeZoneOffset;
        /// <summary>Indicates whether the  TimeZoneOffset property is set</summary>
        public bool	TimeZoneOffsetSet;

        private String	m_TimeZoneID;
        /// <summary>Indicates whether the  TimeZoneID property is set</summary>
        public bool	TimeZoneIDSet;

        /// <summary>
        /// The collection is created on first access through the Schedules getter and not in the
        /// constructor.
        /// </summary>
        private DTOCollection<ScheduleDTO>	m_Schedules;
        /// <summary>Indicates whether the  Schedules property is set</summary>
        public bool	SchedulesSet;

        private SharedScheduleDTO	m_Holidays;
        /// <summary>Indicates whether the  Holidays property is set</summary>
        public bool	HolidaysSet;

        #region **** ClockChangeBehavior
        /// <summary>Gets or sets the behavior to exhibit when clocks change time</summary>
        public Nullable<ClockChangeBehavior>	ClockChangeBehavior
        {
            get { return m_ClockChangeBehavior; }
            set { m_ClockChangeBehavior = value; ClockChangeBehaviorSet = true; }
        }
        #endregion

        #region **** HolidayTreatment
        /// <summary>Gets or sets the holiday treatment.</summary>
        public HolidayTreatment	HolidayTreatment
        {
            get { return m_HolidayTreatment; }
            set { m_HolidayTreatment = value; HolidayTreatmentSet = true; }
        }
        #endregion

        #region **** TimeZoneRule
        /// <summary>Gets or sets the time zone rule.</summary>
        public TimeZoneRule	TimeZoneRule
        {
            get { return m_TimeZoneRule; }
            set { m_TimeZoneRule = value; TimeZoneRuleSet = true; }
        }
        #endregion

        #region **** ObserveDST
        /// <summary>Gets or sets a value indicating whether the target time zone observes Daylight Savings Time</summary>
        public Boolean 	ObserveDST
        {
            get { return m_ObserveDST; }
            set { m_ObserveDST = value; ObserveDSTSet = true; }
        }
        #endregion

        #region **** TimeZoneOffset
        /// <summary>Gets or sets the specific time zone offset.</summary>
        public Int32	TimeZoneOffset
        {
            get { return m_TimeZoneOffset; }
            set { m_TimeZoneOffset = value; TimeZoneOffsetSet = true; }
        }
        #endregion

        #region **** TimeZoneID
        /// <summary>Gets or sets the specific time zone identifier.</summary>
        public String	TimeZoneID
        {
            get { return m_TimeZoneID; }
            set { m_TimeZoneID = value; TimeZoneIDSet = true; }
        }
        #endregion

        /// <summary>
        /// Initializes a new instance of the <see cref="ScheduleTriggerDTO"/> class.
        /// </summary>
        public ScheduleTriggerDTO()
        {}

        /// <summary>Gets the value to use for class key</summary>
        public override String ClassKeyName { get { return nameof(ClassID.ScheduleTrigger); } }
        /// <summary>Returns a value identifying the type of object this <see cref="ADTObjectDTO" /> represents</summary>
        [IgnoreDataMember]
        [XmlIgnore]
        public override ClassID CID { get { return ClassID.ScheduleTrigger; } }

        #region **** Schedules
        /// <summary>Gets the set of schedule DTOs that define when this trigger is fired</summary>
        public DTOCollection<ScheduleDTO> Schedules
        {
            get
            {
                // Just reading Schedules creates an empty collection and sets SchedulesSet. After
                // that, WriteXml writes the collection even if nothing was ever added to it.
                if (m_Schedules == null)
                {
                    m_Schedules = new DTOCollection<ScheduleDTO>();
                    SchedulesSet = true;
                }
                return m_Schedules;
            }
            // Assigning null stores null but still marks the collection as set. The next get then
            // replaces the null with a new empty collection.
            set { m_Schedules = value; SchedulesSet = true; }
        }
        #endregion

        #region **** Holidays
        /// <summary>Gets or sets the holidays defintiion.</summary>
        public SharedScheduleDTO Holidays
        {
            get { return m_Holidays; }
            set { m_Holidays = value; HolidaysSet = true; }
        }
        #endregion

        /// <summary>
        /// Attempts to read a single XML element, returning <c>true</c> if the element was handled.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <param name="reader">The reader.</param>
        protected override bool	TryReadXml(DTOSerializationContext context, XmlReader reader)
        {
            // Trigger-level elements are read by the base first. Only names it does not claim
            // reach the switch.
            if (base.TryReadXml(context, reader))	return true;

            switch (reader.LocalName)
            {
                case nameof(Keys.ClockChangeBehavior):
                    m_ClockChangeBehavior = XmlUtil.ReadValue<ClockChangeBehavior>(reader, ClockChangeBehavior);
                    ClockChangeBehaviorSet = true;
                    break;

                case nameof(Keys.HolidayTreatment):
                    m_HolidayTreatment = XmlUtil.ReadValue<HolidayTreatment>(reader, HolidayTreatment);
                    HolidayTreatmentSet = true;
                    break;

                case nameof(Keys.TimeZoneRule):
                    m_TimeZoneRule = XmlUtil.ReadValue<TimeZoneRule>(reader, TimeZoneRule);
                    TimeZoneRuleSet = true;
                    break;

                case nameof(Keys.ObserveDST):
                    m_ObserveDST = XmlUtil.ReadValue(reader, ObserveDST);
                    ObserveDSTSet = true;
                    break;

                case nameof(Keys.TimeZoneOffset):
                    m_TimeZoneOffset = XmlUtil.ReadValue(reader, TimeZoneOffset);
                    TimeZoneOffsetSet = true;
                    break;

                case nameof(Keys.TimeZoneID):
                    m_TimeZoneID = XmlUtil.ReadValue(reader, TimeZoneID);
                    TimeZoneIDSet = true;
                    break;

                case nameof(Keys.Holidays):
                    ReadRelatedDTO<SharedScheduleDTO>(context, reader, nameof(Keys.Holidays), out m_Holidays, out HolidaysSet);
                    break;

                case nameof(Keys.Schedules):
                    // The collection is read through ReadRelatedCollection, which fills
                    // m_Schedules and SchedulesSet through out parameters and so skips the lazy
                    // getter.
                    ReadRelatedCollection<ScheduleDTO>(context, reader, nameof(Keys.Schedules), out m_Schedules, out SchedulesSet);
                    break;
                
                default:
                    // Names unknown here and in TriggerDTO go to CustomReadXml.
                    return CustomReadXml(context, reader);
            }
            return  true;
        }

        /// <summary>Serializes this object to XML</summary>
        /// <param name="context">The context.</param>
        /// <param name="writer">The writer.</param>
        public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
        {
            // A trigger already written in this pass is emitted only as a "ref" attribute with its
            // UniqueID. Schedules that point back to this trigger depend on that to stop
            // recursing.
            if (context.WrittenObjects.Contains(this))
            {
                writer.WriteAttributeString("ref", UniqueID.ToString());
                return;
            }

            base.WriteXml(context, writer);
            // Reference-only writes stop after the base output.
            if (IsReference)  return;

            if (ClockChangeBehaviorSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, nameof(Keys.ClockChangeBehavior), ClockChangeBehavior);

            if (HolidayTreatmentSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, nameof(Keys.HolidayTreatment), HolidayTreatment);

            if (TimeZoneRuleSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, nameof(Keys.TimeZoneRule), TimeZoneRule);

            if (ObserveDSTSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, nameof(Keys.ObserveDST), ObserveDST);

            if (TimeZoneOffsetSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, nameof(Keys.TimeZoneOffset), TimeZoneOffset);

            if (TimeZoneIDSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, nameof(Keys.TimeZoneID), TimeZoneID);

            // Holidays is written before Schedules, which differs from the order of the Keys enum.
            // Changing the order changes the XML layout.
            if (HolidaysSet)
                WriteRelatedDTO(context, writer, nameof(Keys.Holidays), Holidays);

            // Schedules is read here only after SchedulesSet is confirmed, so writing never
            // creates an empty collection as a side effect.
            if (SchedulesSet)
                WriteRelatedCollection<ScheduleDTO>(context, writer, nameof(Keys.Schedules), Schedules);

            CustomWriteXml(context, writer);
        }
    }
}
