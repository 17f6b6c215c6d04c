/*
 * XML-serializable transfer object for a date criterion: optional start and end dates, a criterion
 * type, an interval and a shared schedule id, plus relations to an exclusion period, a schedule, a
 * shared schedule and a collection of day specifications. Every value has a companion Set flag
 * raised by its setter or by reading its element, and only flagged values are written, so an
 * object can carry a partial set of values. Reading tries DTOBase's names first, then this
 * class's; writing follows DTOBase's identity attributes. The Schedule relation has two layouts
 * chosen by TargetDTOVersion: below 500 it travels as a collection, otherwise as a single object.
 */
using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;
using System.Runtime.Serialization;

using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
    public class DateCriterionDTO : ADTObjectDTO, IXmlSerializable
    {
        #region private variables
        /// <summary>
        /// This class never clears a Set flag; once raised, the value is written even if it is null
        /// or equal to its old value.
        /// </summary>
        public bool StartDateSet;
        private DateTime? m_StartDate;
        /// <summary>
        /// Assigning null raises the flag like any other value, so the null is passed to
        /// XmlUtil.WriteValue on write.
        /// </summary>
        public DateTime? StartDate
        {
            get { return m_StartDate; }
            set
            {
                m_StartDate = value;
                StartDateSet = true;
            }
        }
        public bool EndDateSet;
        private DateTime? m_EndDate;
        public DateTime? EndDate
        {
            get { return m_EndDate; }
            set
            {
                m_EndDate = value;
                EndDateSet = true;
            }
        }
        public bool SharedScheduleOIDSet;
        private Guid? m_SharedScheduleOID;
        public Guid? SharedScheduleOID
        {
            get { return m_SharedScheduleOID; }
            set
            {
                m_SharedScheduleOID = value;
                SharedScheduleOIDSet = true;
            }
        }
        public bool CriterionTypeSet;
        /// <summary>
        /// Not nullable: while CriterionTypeSet is false the field holds the enum's default and is
        /// not written.
        /// </summary>
        private DateCriterionType m_CriterionType;
        public DateCriterionType CriterionType
        {
            get { return m_CriterionType; }
            set
            {
                m_CriterionType = value;
                CriterionTypeSet = true;
            }
        }
        public bool IntervalSet;
        private int? m_Interval;
        public int? Interval
        {
            get { return m_Interval; }
            set
            {
                m_Interval = value;
                IntervalSet = true;
            }
        }
        #endregion
        #region constructors

        public DateCriterionDTO() : base()
        {
        }

        #endregion
        #region properties
        /// <summary>
        /// Sent as the Class attribute, so DTOFactory has to map this key back to this type for a
        /// related DateCriterion element to be read.
        /// </summary>
        public override string ClassKeyName
        {
            get
            {
                return "DateCriterion";
            }
        }
        /// <summary>
        /// The attributes keep this fixed class id out of data-contract and XmlSerializer output.
        /// </summary>
        [IgnoreDataMember]
        [XmlIgnore]
        public override ClassID CID
        {
            get
            {
                return ClassID.DateCriterion;
            }
        }
        public bool DaysSet;
        private DTOCollection<DaySpecificationDTO> m_Days;
        public DTOCollection<DaySpecificationDTO> Days
        {
            get
            {
                // Reading Days when no collection exists creates an empty one and raises DaysSet,
                // so merely reading the property causes an empty Days element to be written.
                if (m_Days == null)
                {
                    m_Days = new DTOCollection<DaySpecificationDTO>();
                    DaysSet = true;
                }
                return m_Days;
            }
            set
            {
                m_Days = value;
                DaysSet = true;
            }
        }
        public bool SharedScheduleSet;
        private SharedScheduleDTO m_SharedSchedule;
        public SharedScheduleDTO SharedSchedule
        {
            get { return m_SharedSchedule; }
            set
            {
                m_SharedSchedule = value;
                SharedScheduleSet = true;
            }
        }
        public bool ExclusionPeriodSet;
        private ExclusionPeriodDTO m_ExclusionPeriod;
        public ExclusionPeriodDTO ExclusionPeriod
        {
            get { return m_ExclusionPeriod; }
            set
            {
                m_ExclusionPeriod = value;
                ExclusionPeriodSet = true;
            }
        }
        public bool ScheduleSet;
        private ScheduleDTO m_Schedule;
        public ScheduleDTO Schedule
        {
            get { return m_Schedule; }
            set
            {
                m_Schedule = value;
                ScheduleSet = true;
            }
        }
        #endregion
        #region XML
        /// <summary>
        /// Values go straight into the backing fields and flags, not through the setters; names no
        /// case matches go to CustomReadXml.
        /// </summary>
        protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
        {
            if (base.TryReadXml(context, reader))
            {
                return true;
            }
            switch (reader.LocalName)
            {
                case "StartDate":
                    // The type of the current value selects which XmlUtil.ReadValue is used.
                    m_StartDate = XmlUtil.ReadValue(reader, StartDate);
                    StartDateSet = true;
                    return true;
                case "EndDate":
                    m_EndDate = XmlUtil.ReadValue(reader, EndDate);
                    EndDateSet = true;
                    return true;
                case "SharedScheduleOID":
                    m_SharedScheduleOID = XmlUtil.ReadValue(reader, SharedScheduleOID);
                    SharedScheduleOIDSet = true;
                    return true;
                case "CriterionType":
                    m_CriterionType = XmlUtil.ReadValue(reader, CriterionType);
                    CriterionTypeSet = true;
                    return true;
                case "Interval":
                    m_Interval = XmlUtil.ReadValue(reader, Interval);
                    IntervalSet = true;
                    return true;
                case "ExclusionPeriod":
                    // The flag field is passed as an out argument, so the virtual ReadRelatedDTO,
                    // overridden below, sets it.
                    ReadRelatedDTO(context, reader, "ExclusionPeriod", out m_ExclusionPeriod, out ExclusionPeriodSet);
                    return true;
                case "Schedule":
                    // TargetDTOVersion has already been taken from the Version attribute, so the
                    // override below reads the layout this element was written in.
                    ReadRelatedDTO(context, reader, "Schedule", out m_Schedule, out ScheduleSet);
                    return true;
                case "SharedSchedule":
                    ReadRelatedDTO(context, reader, "SharedSchedule", out m_SharedSchedule, out SharedScheduleSet);
                    return true;
                case "Days":
                    // Replaces any existing Days collection with the one just read.
                    ReadRelatedCollection(context, reader, "Days", out m_Days, out DaysSet);
                    return true;
            }
            return CustomReadXml(context, reader);
        }
        public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
        {
            // Checked before calling the base so a repeat visit writes only the ref attribute and
            // none of the elements below; the base's own check then finds the object not yet
            // recorded and adds it.
            if (context.WrittenObjects.Contains(this))
            {
                writer.WriteAttributeString("ref", UniqueID.ToString());
                return;
            }
            base.WriteXml(context, writer);
            // A reference-only object carries just the identity attributes.
            if (IsReference)
            {
                return;
            }
            // Only flagged values are written; element order does not matter on read because
            // TryReadXml matches by name.
            if (StartDateSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "StartDate", StartDate); }
            if (EndDateSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "EndDate", EndDate); }
            if (SharedScheduleOIDSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "SharedScheduleOID", SharedScheduleOID); }
            if (CriterionTypeSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "CriterionType", CriterionType); }
            if (IntervalSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "Interval", Interval); }
            if (ExclusionPeriodSet) { WriteRelatedDTO(context, writer, "ExclusionPeriod", ExclusionPeriod); }
            if (ScheduleSet) { WriteRelatedDTO(context, writer, "Schedule", Schedule); }
            if (SharedScheduleSet) { WriteRelatedDTO(context, writer, "SharedSchedule", SharedSchedule); }
            if (DaysSet) { WriteRelatedCollection(context, writer, "Days", Days); }
            // Hook runs last, still inside this object's element.
            CustomWriteXml(context, writer);
        }
        protected override void WriteRelatedDTO(DTOSerializationContext context, XmlWriter writer, string relationName, DTOBase relation)
        {
            // Because a relation has changed from Collection to single item, we can't reuse relation names
            // from previous versions.
            if (relationName == "Schedule" && TargetDTOVersion < 500)
            {
                WriteScheduleDTO4x(context, writer, relation);
            }
            else
            {
                base.WriteRelatedDTO(context, writer, relationName, relation);
            }
        }
        private void WriteScheduleDTO4x(DTOSerializationContext context, XmlWriter writer, DTOBase relation)
        {
            // Because a relation has changed from Collection to single item, we can't reuse relation names
            // from previous versions.
            if (ScheduleSet)
            {
                // The single Schedule becomes a one-item collection, or an empty one when Schedule
                // is null, so a null schedule is written as an empty collection rather than a nil
                // element.
                DTOCollection<ScheduleDTO> relationCollection = new DTOCollection<ScheduleDTO>();
                if (Schedule != null)
                {
                    relationCollection.Add(Schedule);
                }
                // The base collection writer produces a Schedule element holding the collection,
                // matching what ReadScheduleDTO4x expects.
                base.WriteRelatedCollection(context, writer, "Schedule", relationCollection);
            }
        }

        protected override void ReadRelatedDTO<T>(DTOSerializationContext context, XmlReader reader, string relationName, out T relatedDTO, out bool relatedDTOSet)
        {
            // Because a relation has changed from Collection to single item, we can't reuse relation names
            // from previous versions.
            if (relationName == "Schedule" && TargetDTOVersion < 500)
            {
                ReadScheduleDTO4x(context, reader, out relatedDTO, out relatedDTOSet);
            }
            else
            {
                base.ReadRelatedDTO(context, reader, relationName, out relatedDTO, out relatedDTOSet);
            }
        }

        private void ReadScheduleDTO4x<T>(DTOSerializationContext context, XmlReader reader, out T relatedDTO, out bool relatedDTOSet) where T : DTOBase
        {
            // The flag is raised even when the collection turns out empty.
            relatedDTOSet = true;
            DTOCollection<ScheduleDTO> scheduleCollection = ReadRelatedCollection<ScheduleDTO>(context, reader);
            // Only the first item is kept and any further items are dropped; an empty collection,
            // or a first item that is not a T, gives null.
            relatedDTO = scheduleCollection.FirstOrDefault() as T;
        }
        #endregion
    }
}
