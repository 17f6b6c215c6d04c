/*
 * XML-serializable transfer object for a day specification. It holds month, day and weekday masks,
 * an offset, name, occurrence, specification type, recurrence and its reference point, an optional
 * year, enabled and relativity values and Treat31stAsLast, plus relations to a DateCriterion, an
 * OccurrenceBase day specification and a collection of owning day specifications. As in
 * DateCriterionDTO, each value has a Set flag raised by its setter or when its element is read,
 * TryReadXml dispatches child elements by name after DTOBase, and WriteXml emits only flagged
 * values after the identity attributes. Since relations can lead back to objects already in the
 * graph, the context's ref handling keeps writing and reading these cycles finite.
 */
using System;
using System.Linq;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;
using System.Runtime.Serialization;

using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
    public class DaySpecificationDTO : ADTObjectDTO, IXmlSerializable
    {
        #region private variables
        /// <summary>
        /// The masks are stored and written as plain integers; this class neither interprets nor
        /// checks their bits.
        /// </summary>
        public bool MonthMaskSet;
        private int m_MonthMask;
        public int MonthMask
        {
            get { return m_MonthMask; }
            set
            {
                // Assigning the same value again still raises the flag.
                m_MonthMask = value;
                MonthMaskSet = true;
            }
        }
        public bool DayMaskSet;
        private int m_DayMask;
        public int DayMask
        {
            get { return m_DayMask; }
            set
            {
                m_DayMask = value;
                DayMaskSet = true;
            }
        }
        public bool WeekdayMaskSet;
        private int m_WeekdayMask;
        public int WeekdayMask
        {
            get { return m_WeekdayMask; }
            set
            {
                m_WeekdayMask = value;
                WeekdayMaskSet = true;
            }
        }
        public bool OffsetSet;
        private int m_Offset;
        /// <summary>
        /// Zero is also the value of an unset Offset, so only the flag decides: an explicit 0 is
        /// written, an unset one is not.
        /// </summary>
        public int Offset
        {
            get { return m_Offset; }
            set
            {
                m_Offset = value;
                OffsetSet = true;
            }
        }
        public bool NameSet;
        private string m_Name;
        /// <summary>
        /// A null or empty name assigned through the setter is still flagged and written.
        /// </summary>
        public string Name
        {
            get { return m_Name; }
            set
            {
                m_Name = value;
                NameSet = true;
            }
        }
        public bool OccurrenceSet;
        private OccurrenceType m_Occurrence;
        public OccurrenceType Occurrence
        {
            get { return m_Occurrence; }
            set
            {
                m_Occurrence = value;
                OccurrenceSet = true;
            }
        }
        public bool SpecificationTypeSet;
        private DaySpecificationType m_SpecificationType;
        public DaySpecificationType SpecificationType
        {
            get { return m_SpecificationType; }
            set
            {
                m_SpecificationType = value;
                SpecificationTypeSet = true;
            }
        }
        public bool RecurrenceSet;
        private int m_Recurrence;
        public int Recurrence
        {
            get { return m_Recurrence; }
            set
            {
                m_Recurrence = value;
                RecurrenceSet = true;
            }
        }
        public bool YearSet;
        /// <summary>
        /// The only nullable scalar here, so an explicit null year can be flagged and written,
        /// which the non-nullable fields cannot express.
        /// </summary>
        private int? m_Year;
        public int? Year
        {
            get { return m_Year; }
            set
            {
                m_Year = value;
                YearSet = true;
            }
        }
        public bool RecurrenceRelativeToSet;
        private RecurrenceStart m_RecurrenceRelativeTo;
        public RecurrenceStart RecurrenceRelativeTo
        {
            get { return m_RecurrenceRelativeTo; }
            set
            {
                m_RecurrenceRelativeTo = value;
                RecurrenceRelativeToSet = true;
            }
        }
        public bool EnabledSet;
        /// <summary>
        /// An unset Enabled reads as false; only EnabledSet tells the two apart.
        /// </summary>
        private bool m_Enabled;
        public bool Enabled
        {
            get { return m_Enabled; }
            set
            {
                m_Enabled = value;
                EnabledSet = true;
            }
        }
        public bool RelativityTypeSet;
        private RelativityType m_RelativityType;
        public RelativityType RelativityType
        {
            get { return m_RelativityType; }
            set
            {
                m_RelativityType = value;
                RelativityTypeSet = true;
            }
        }
        public bool Treat31stAsLastSet;
        private bool m_Treat31stAsLast;
        public bool Treat31stAsLast
        {
            get { return m_Treat31stAsLast; }
            set
            {
                m_Treat31stAsLast = value;
                Treat31stAsLastSet = true;
            }
        }
        #endregion
        #region constructors

        public DaySpecificationDTO() : base()
        {
        }

        #endregion
        #region properties
        public override string ClassKeyName
        {
            get
            {
                // Written as the Class attribute on every full write of this object, and looked up
                // by DTOFactory on read.
                return "DaySpecification";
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
                return ClassID.DaySpecification;
            }
        }
        public bool OwningDaySpecificationsSet;
        private DTOCollection<DaySpecificationDTO> m_OwningDaySpecifications;
        public DTOCollection<DaySpecificationDTO> OwningDaySpecifications
        {
            get
            {
                // As with DateCriterionDTO.Days, reading the property when empty creates a
                // collection and raises the flag, so an empty element is then written.
                if (m_OwningDaySpecifications == null)
                {
                    m_OwningDaySpecifications = new DTOCollection<DaySpecificationDTO>();
                    OwningDaySpecificationsSet = true;
                }
                return m_OwningDaySpecifications;
            }
            set
            {
                m_OwningDaySpecifications = value;
                OwningDaySpecificationsSet = true;
            }
        }
        public bool DateCriterionSet;
        private DateCriterionDTO m_DateCriterion;
        /// <summary>
        /// When this points at an object already being written, such as a criterion whose Days
        /// include this specification, only a ref is emitted; on read that ref resolves because the
        /// criterion registered its id before reading its children.
        /// </summary>
        public DateCriterionDTO DateCriterion
        {
            get { return m_DateCriterion; }
            set
            {
                m_DateCriterion = value;
                DateCriterionSet = true;
            }
        }
        public bool OccurrenceBaseSet;
        private DaySpecificationDTO m_OccurrenceBase;
        /// <summary>
        /// Same type as its owner, so a chain of OccurrenceBase elements nests until a null,
        /// written as nil, or an already-written object, written as ref, ends it.
        /// </summary>
        public DaySpecificationDTO OccurrenceBase
        {
            get { return m_OccurrenceBase; }
            set
            {
                m_OccurrenceBase = value;
                OccurrenceBaseSet = true;
            }
        }
        #endregion
        #region XML
        protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
        {
            if (base.TryReadXml(context, reader))
            {
                return true;
            }
            switch (reader.LocalName)
            {
                case "MonthMask":
                    // Each case sets the backing field and flag directly, bypassing the setter but
                    // leaving the pair as the setter would.
                    m_MonthMask = XmlUtil.ReadValue(reader, MonthMask);
                    MonthMaskSet = true;
                    return true;
                case "DayMask":
                    m_DayMask = XmlUtil.ReadValue(reader, DayMask);
                    DayMaskSet = true;
                    return true;
                case "WeekdayMask":
                    m_WeekdayMask = XmlUtil.ReadValue(reader, WeekdayMask);
                    WeekdayMaskSet = true;
                    return true;
                case "Offset":
                    m_Offset = XmlUtil.ReadValue(reader, Offset);
                    OffsetSet = true;
                    return true;
                case "Name":
                    m_Name = XmlUtil.ReadValue(reader, Name);
                    NameSet = true;
                    return true;
                case "Occurrence":
                    m_Occurrence = XmlUtil.ReadValue(reader, Occurrence);
                    OccurrenceSet = true;
                    return true;
                case "SpecificationType":
                    m_SpecificationType = XmlUtil.ReadValue(reader, SpecificationType);
                    SpecificationTypeSet = true;
                    return true;
                case "Recurrence":
                    m_Recurrence = XmlUtil.ReadValue(reader, Recurrence);
                    RecurrenceSet = true;
                    return true;
                case "Year":
                    m_Year = XmlUtil.ReadValue(reader, Year);
                    YearSet = true;
                    return true;
                case "RecurrenceRelativeTo":
                    m_RecurrenceRelativeTo = XmlUtil.ReadValue(reader, RecurrenceRelativeTo);
                    RecurrenceRelativeToSet = true;
                    return true;
                case "Enabled":
                    m_Enabled = XmlUtil.ReadValue(reader, Enabled);
                    EnabledSet = true;
                    return true;
                case "RelativityType":
                    m_RelativityType = XmlUtil.ReadValue(reader, RelativityType);
                    RelativityTypeSet = true;
                    return true;
                case "Treat31stAsLast":
                    m_Treat31stAsLast = XmlUtil.ReadValue(reader, Treat31stAsLast);
                    Treat31stAsLastSet = true;
                    return true;
                case "DateCriterion":
                    // A ref here to the criterion currently being read resolves to that very
                    // instance through context.ReadObjects.
                    ReadRelatedDTO(context, reader, "DateCriterion", out m_DateCriterion, out DateCriterionSet);
                    return true;
                case "OccurrenceBase":
                    ReadRelatedDTO(context, reader, "OccurrenceBase", out m_OccurrenceBase, out OccurrenceBaseSet);
                    return true;
                case "OwningDaySpecifications":
                    // Replaces any collection assigned before reading.
                    ReadRelatedCollection(context, reader, "OwningDaySpecifications", out m_OwningDaySpecifications, out OwningDaySpecificationsSet);
                    return true;
            }
            // Unmatched names go to CustomReadXml; false there lets DTOBase skip the element, so
            // unknown elements do not stop the read.
            return CustomReadXml(context, reader);
        }
        public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
        {
            // Same early ref check as DateCriterionDTO, needed so a repeat visit writes no
            // elements after the ref attribute.
            if (context.WrittenObjects.Contains(this))
            {
                writer.WriteAttributeString("ref", UniqueID.ToString());
                return;
            }
            base.WriteXml(context, writer);
            // Reference-only objects stop after the identity attributes.
            if (IsReference)
            {
                return;
            }
            // Scalars first, then relations; readers match by name, so this order is not required
            // for reading.
            if (MonthMaskSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "MonthMask", MonthMask); }
            if (DayMaskSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "DayMask", DayMask); }
            if (WeekdayMaskSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "WeekdayMask", WeekdayMask); }
            if (OffsetSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "Offset", Offset); }
            if (NameSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "Name", Name); }
            if (OccurrenceSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "Occurrence", Occurrence); }
            if (SpecificationTypeSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "SpecificationType", SpecificationType); }
            if (RecurrenceSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "Recurrence", Recurrence); }
            // A flagged null Year is still passed to WriteValue.
            if (YearSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "Year", Year); }
            if (RecurrenceRelativeToSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "RecurrenceRelativeTo", RecurrenceRelativeTo); }
            if (EnabledSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "Enabled", Enabled); }
            if (RelativityTypeSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "RelativityType", RelativityType); }
            if (Treat31stAsLastSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "Treat31stAsLast", Treat31stAsLast); }
            // Relations go through the virtual WriteRelatedDTO, so null becomes a nil element and
            // an object already in context.WrittenObjects becomes a ref.
            if (DateCriterionSet) { WriteRelatedDTO(context, writer, "DateCriterion", DateCriterion); }
            if (OccurrenceBaseSet) { WriteRelatedDTO(context, writer, "OccurrenceBase", OccurrenceBase); }
            // If null was assigned, the getter substitutes an empty collection, so an element is
            // still written.
            if (OwningDaySpecificationsSet) { WriteRelatedCollection(context, writer, "OwningDaySpecifications", OwningDaySpecifications); }
            CustomWriteXml(context, writer);
        }
        #endregion
    }
}
