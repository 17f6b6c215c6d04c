using System;

using System.Xml;
using System.Runtime.Serialization;
using System.Xml.Serialization;

using RenroTia.adTempus.Shared;
using RenroTia.adTempus.Resources;

namespace RenroTia.adTempus.EntityCore
{
    /// <summary>
    /// A schedule holds a name, an enabled flag, optional date and time criteria, a link to its
    /// trigger and an optional shared schedule. Each part is serialized only when its Set flag is
    /// true.
    /// </summary>
    public class ScheduleDTO : ADTObjectDTO, IXmlSerializable
    {
        /// <summary>
        /// These member names double as XML element names through nameof, so renaming one breaks
        /// existing XML.
        /// </summary>
        [DataContract]
        public enum Keys
        {
            [EnumMember]
            Name,
            [EnumMember]
            Enabled,
            [EnumMember] 
            SharedScheduleOID,
            [EnumMember]
            DateCriterion,
            [EnumMember]
            TimeCriterion,
            [EnumMember]
            ScheduleTrigger,
            [EnumMember]
            SharedSchedule,
        }

        private String	m_Name;
        /// <summary>Indicates whether the  Name property is set</summary>
        public bool		NameSet;

        /// <summary>
        /// An unset Enabled reads as false. EnabledSet tells an explicit false apart from "not
        /// given".
        /// </summary>
        private Boolean	m_Enabled;
        /// <summary>Indicates whether the  Enabled property is set</summary>
        public bool		EnabledSet;

        /// <summary>
        /// A null value means the schedule is not based on a shared schedule. Assigning null still
        /// marks the property as set, and it is then written with no value.
        /// </summary>
        private System.Nullable<Guid>		m_SharedScheduleOID;
        /// <summary>Indicates whether the  SharedScheduleOID property is set</summary>
        public bool		SharedScheduleOIDSet;

        /// <summary>
        /// A schedule refers to its trigger, and the trigger's Schedules collection refers back to
        /// the schedule. The written-objects check in WriteXml is what keeps this pair from
        /// recursing without end.
        /// </summary>
        private ScheduleTriggerDTO	m_ScheduleTrigger;
        /// <summary>Indicates whether the  ScheduleTrigger property is set</summary>
        public bool		ScheduleTriggerSet;

        private SharedScheduleDTO	m_SharedSchedule;
        /// <summary>Indicates whether the  SharedSchedule property is set</summary>
        public bool		SharedScheduleSet;

        private DateCriterionDTO	m_DateCriterion;
        /// <summary>Indicates whether the  DateCriterion property is set</summary>
        public bool		DateCriterionSet;

        private TimeCriterionDTO	m_TimeCriterion;
        /// <summary>Indicates whether the  TimeCriterion property is set</summary>
        public bool		TimeCriterionSet;

        #region **** Name
        /// <summary>Gets the name this DTO</summary>
        public String  Name
        {
            get { return m_Name; }
            set { m_Name = value; NameSet = true; }
        }
        #endregion

        #region **** Enabled
        /// <summary>Gets a value indicating whether this <see cref="ScheduleDTO"/> is enabled.</summary>
        public Boolean Enabled
        {
            get { return m_Enabled; }
            set { m_Enabled = value; EnabledSet = true; }
        }
        #endregion

        #region **** SharedScheduleOID
        /// <summary>Gets or sets the shared schedule object identifier. No value indicates that this schedule is not based on a shared schedule.</summary>
        public Nullable<Guid>   SharedScheduleOID
        {
            get { return m_SharedScheduleOID; }
            set { m_SharedScheduleOID = value; SharedScheduleOIDSet = true; }
        }
        #endregion

        /// <summary>
        /// Initializes a new instance of the <see cref="ScheduleDTO"/> class.
        /// </summary>
        public ScheduleDTO()
        {}

        /// <summary>Gets the value to use for class key</summary>
        public override String ClassKeyName { get { return nameof(ClassID.Schedule); } }
        /// <summary>Returns a value identifying the type of object this <see cref="ADTObjectDTO" /> represents</summary>
        [IgnoreDataMember]
        [XmlIgnore]
        public override ClassID CID { get { return ClassID.Schedule; } }

        #region **** ScheduleTrigger
        /// <summary>Gets or sets the schedule trigger</summary>
        public ScheduleTriggerDTO	ScheduleTrigger
        {
            get { return m_ScheduleTrigger; }
            set { m_ScheduleTrigger = value; ScheduleTriggerSet = true; }
        }
        #endregion

        #region **** SharedSchedule
        /// <summary>Gets or sets the shared schedule</summary>
        public SharedScheduleDTO	SharedSchedule
        {
            get { return m_SharedSchedule; }
            set { m_SharedSchedule = value; SharedScheduleSet = true; }
        }
        #endregion

        #region **** DateCriterion
        /// <summary>Gets or sets the date criterion</summary>
        public DateCriterionDTO	DateCriterion
        {
            get { return m_DateCriterion; }
            set { m_DateCriterion = value; DateCriterionSet = true; }
        }
        #endregion

        #region **** TimeCriterion
        /// <summary>Gets or sets the time criterion</summary>
        public TimeCriterionDTO	TimeCriterion
        {
            get { return m_TimeCriterion; }
            set { m_TimeCriterion = value; TimeCriterionSet = true; }
        }
        #endregion

        /// <summary>
        /// Attempts to read a single XML element, returning <c>true</c> if the element was handled.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <param name="reader">The reader.</param>
        protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
        {
            // Elements handled by ADTObjectDTO are consumed before the switch. A key here that
            // shares a base name would never be read.
            if (base.TryReadXml(context, reader)) return true;

            switch (reader.LocalName)
            {
                case nameof(Keys.Name):
                    m_Name = XmlUtil.ReadValue(reader, Name);
                    NameSet = true;
                    break;

                case nameof(Keys.Enabled):
                    m_Enabled = XmlUtil.ReadValue(reader, Enabled);
                    EnabledSet = true;
                    break;

                case nameof(Keys.SharedScheduleOID):
                    m_SharedScheduleOID = XmlUtil.ReadValue(reader, SharedScheduleOID);
                    SharedScheduleOIDSet = true;
                    break;

                case nameof(Keys.DateCriterion):
                    // ReadRelatedDTO sets both the field and the DateCriterionSet flag through out
                    // parameters.
                    ReadRelatedDTO<DateCriterionDTO>(context, reader, nameof(Keys.DateCriterion), out m_DateCriterion, out DateCriterionSet);
                    break;

                case nameof(Keys.TimeCriterion):
                    ReadRelatedDTO<TimeCriterionDTO>(context, reader, nameof(Keys.TimeCriterion), out m_TimeCriterion, out TimeCriterionSet);
                    break;

                case nameof(Keys.ScheduleTrigger):
                    ReadRelatedDTO<ScheduleTriggerDTO>(context, reader, nameof(Keys.ScheduleTrigger), out m_ScheduleTrigger, out ScheduleTriggerSet);
                    break;

                case nameof(Keys.SharedSchedule):
                    ReadRelatedDTO<SharedScheduleDTO>(context, reader, nameof(Keys.SharedSchedule), out m_SharedSchedule, out SharedScheduleSet);
                    break;

                default:
                    // Names this class and its base do not know go to CustomReadXml, and its
                    // result is returned as is.
                    return CustomReadXml(context, reader);
            }
            return  true;
        }


        /// <summary>Serializes this object to XML</summary>
        /// <param name="context">The context.</param>
        /// <param name="writer">The writer.</param>
        public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
        {
            // A schedule already written in this pass, for example through its trigger's
            // collection, is emitted only as a "ref" attribute with its UniqueID.
            if (context.WrittenObjects.Contains(this))
            {
                writer.WriteAttributeString("ref", UniqueID.ToString());
                return;
            }

            base.WriteXml(context, writer);
            // Reference-only writes stop after the base output.
            if (IsReference)  return;

            if (NameSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, nameof(Keys.Name), Name);

            if (EnabledSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, nameof(Keys.Enabled), Enabled);

            if (SharedScheduleOIDSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, nameof(Keys.SharedScheduleOID), SharedScheduleOID);

            // Related objects are written in the same order as the Keys enum, each only when its
            // Set flag is true.
            if (DateCriterionSet)
                WriteRelatedDTO(context, writer, nameof(Keys.DateCriterion), DateCriterion);

            if (TimeCriterionSet)
                WriteRelatedDTO(context, writer, nameof(Keys.TimeCriterion), TimeCriterion);

            // Writing the trigger can lead back to this schedule through the trigger's Schedules.
            // That return trip only works because this object was already recorded as written.
            if (ScheduleTriggerSet)
                WriteRelatedDTO(context, writer, nameof(Keys.ScheduleTrigger), ScheduleTrigger);

            if (SharedScheduleSet)
                WriteRelatedDTO(context, writer, nameof(Keys.SharedSchedule), SharedSchedule);

            CustomWriteXml(context, writer);
        }
    }
}
