using System;

using RenroTia.adTempus.Shared;
using RenroTia.adTempus.Resources;


using System.Xml;
using System.Runtime.Serialization;
using System.Xml.Serialization;

namespace RenroTia.adTempus.EntityCore
{
    /// <summary>Represents a response event</summary>
    /// <seealso cref="RenroTia.adTempus.EntityCore.ADTObjectDTO" />
    public class ResponseEventDTO : ADTObjectDTO, IXmlSerializable
    {
        /// <summary>
        /// The member names of this enum are the XML element names, because reads and writes match
        /// them through nameof. Renaming a member changes the element name, so XML written earlier
        /// would no longer be recognised.
        /// </summary>
        [DataContract]
        public enum Keys
        {
            [EnumMember]
            Event,
            [EnumMember]
            ExitCodeMin,
            [EnumMember]
            ExitCodeMax,
            [EnumMember]
            ComparisonOperator,
            [EnumMember]
            TargetResult,
            [EnumMember]
            CustomEventID,
            [EnumMember]
            Threshold,
            [EnumMember]
            ThresholdType,
            [EnumMember]
            Sequence,
            [EnumMember]
            CustomEventData,
            [EnumMember]
            ExitCodeRange,
            [EnumMember]
            Response,
            [EnumMember]
            SelectionScript,
        }

        /// <summary>
        /// Each property pairs a backing field with a public Set flag. Only properties whose flag
        /// is true are written, so an untouched property is left out of the XML rather than written
        /// as its default.
        /// </summary>
        private JobEvent                m_Event;
        /// <summary>Indicates whether the  Event property is set</summary>
        public bool                    EventSet;

        /// <summary>
        /// Being null and not being set are separate states. Assigning null still sets
        /// ExitCodeMinSet, so the element is written with no value.
        /// </summary>
        private Nullable<Int32>         m_ExitCodeMin;
        /// <summary>Indicates whether the  ExitCodeMin property is set</summary>
        public bool                    ExitCodeMinSet;

        private Nullable<Int32>         m_ExitCodeMax;
        /// <summary>Indicates whether the  ExitCodeMax property is set</summary>
        public bool                    ExitCodeMaxSet;

        private Nullable<ExitCodeTestType> m_ComparisonOperator;
        /// <summary>Indicates whether the  ComparisonOperator property is set</summary>
        public bool                     ComparisonOperatorSet;

        private String  m_TargetResult;
        /// <summary>Indicates whether the  TargetResult property is set</summary>
        public bool     TargetResultSet;

        private String  m_CustomEventID;
        /// <summary>Indicates whether the  CustomEventID property is set</summary>
        public bool     CustomEventIDSet;

        /// <summary>
        /// An unset Threshold reads as 0. Check ThresholdSet to tell "not given" apart from an
        /// explicit zero.
        /// </summary>
        private Decimal m_Threshold;
        /// <summary>Indicates whether the  Threshold property is set</summary>
        public bool     ThresholdSet;

        private EventThresholdType      m_ThresholdType;
        /// <summary>Indicates whether the  ThresholdType property is set</summary>
        public bool                     ThresholdTypeSet;

        private Nullable<Int32>         m_Sequence;
        /// <summary>Indicates whether the  Sequence property is set</summary>
        public bool                     SequenceSet;

        private String  m_CustomEventData;
        /// <summary>Indicates whether the  CustomEventData property is set</summary>
        public bool     CustomEventDataSet;

        private String  m_ExitCodeRange;
        /// <summary>Indicates whether the  ExitCodeRange property is set</summary>
        public bool     ExitCodeRangeSet;

        private ResponseDTO m_Response;
        /// <summary>Indicates whether the  Response property is set</summary>
        public bool     ResponseSet;

        private ScriptDTO m_SelectionScript;
        /// <summary>Indicates whether the  SelectionScript property is set</summary>
        public bool     SelectionScriptSet;

        #region **** Event
        /// <summary>Gets or sets the event type</summary>
        public JobEvent Event
        {
            get { return m_Event; }
            // Any assignment marks the property as set, even one that stores the current or
            // default value. After that the property is always serialized.
            set { m_Event = value; EventSet = true; }
        }
        #endregion

        #region **** ExitCodeMin
        /// <summary>Gets or sets the minimum exit code to test against</summary>
        public Nullable<Int32> ExitCodeMin
        {
            get { return m_ExitCodeMin; }
            set { m_ExitCodeMin = value; ExitCodeMinSet = true; }
        }
        #endregion

        #region **** ExitCodeMax
        /// <summary>Gets or sets the maximum exit code to test against</summary>
        public Nullable<Int32> ExitCodeMax
        {
            get { return m_ExitCodeMax; }
            set { m_ExitCodeMax = value; ExitCodeMaxSet = true; }
        }
        #endregion

        #region **** ComparisonOperator
        /// <summary>
        /// Gets or sets the exit code test type
        /// </summary>
        public Nullable<ExitCodeTestType> ComparisonOperator
        {
            get { return m_ComparisonOperator; }
            set { m_ComparisonOperator = value; ComparisonOperatorSet = true; }
        }
        #endregion

        #region **** TargetResult
        /// <summary>Gets or sets the target result</summary>
        public String   TargetResult
        {
            get { return m_TargetResult; }
            set { m_TargetResult = value; TargetResultSet = true; }
        }
        #endregion

        #region **** CustomEventID
        /// <summary>Gets or sets the custom event identifier</summary>
        public String   CustomEventID
        {
            get { return m_CustomEventID; }
            set { m_CustomEventID = value; CustomEventIDSet = true; }
        }
        #endregion

        #region **** Threshold
        /// <summary>Gets or sets the threshold</summary>
        public Decimal  Threshold
        {
            get { return m_Threshold; }
            set { m_Threshold = value; ThresholdSet = true; }
        }
        #endregion

        #region **** ThresholdType
        /// <summary>Gets or sets the type of the event threshold</summary>
        public EventThresholdType   ThresholdType
        {
            get { return m_ThresholdType; }
            set { m_ThresholdType = value; ThresholdTypeSet = true; }
        }
        #endregion

        #region **** Sequence
        /// <summary>Gets or sets the sequence.</summary>
        public Nullable<Int32>  Sequence
        {
            get { return m_Sequence; }
            set { m_Sequence = value; SequenceSet = true; }
        }
        #endregion

        #region **** CustomEventData
        /// <summary>Gets or sets the custom event data</summary>
        public String   CustomEventData
        {
            get { return m_CustomEventData; }
            set { m_CustomEventData = value; CustomEventDataSet = true; }
        }
        #endregion

        #region **** ExitCodeRange
        /// <summary>Gets or sets the exit code range.</summary>
        public String   ExitCodeRange
        {
            get { return m_ExitCodeRange; }
            set { m_ExitCodeRange = value; ExitCodeRangeSet = true; }
        }
        #endregion

        /// <summary>
        /// Initializes a new instance of the <see cref="ResponseEventDTO"/> class.
        /// </summary>
        public ResponseEventDTO()
        {}

        /// <summary>Gets the value to use for class key</summary>
        public override String ClassKeyName { get { return nameof(ClassID.ResponseEvent); } }
        /// <summary>Returns a value identifying the type of object this <see cref="ADTObjectDTO" /> represents</summary>
        [IgnoreDataMember]
        [XmlIgnore]
        public override ClassID CID { get { return ClassID.ResponseEvent; } }

        #region **** Response
        /// <summary>Gets or sets the response</summary>
        public ResponseDTO Response
        {
            get { return m_Response; }
            set { m_Response = value; ResponseSet = true; }
        }
        #endregion

        #region **** SelectionScript
        /// <summary>Gets or sets the selection script</summary>
        public ScriptDTO SelectionScript
        {
            get { return m_SelectionScript; }
            set { m_SelectionScript = value; SelectionScriptSet = true; }
        }
        #endregion

        /// <summary>
        /// Attempts to read a single XML element, returning <c>true</c> if the element was handled.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <param name="reader">The reader.</param>
        protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
        {
            // The base class gets the element first. A name it handles never reaches the switch,
            // so a key here that shares a base element name would never be read.
            if (base.TryReadXml(context, reader)) return true;

            switch (reader.LocalName)
            {
                case nameof(Keys.Event):
                    // The backing field and flag are assigned directly, bypassing the setter. The
                    // current property value is passed to ReadValue together with the reader.
                    m_Event = XmlUtil.ReadValue<JobEvent>(reader, Event);
                    EventSet = true;
                    break;

                case nameof(Keys.ExitCodeMin):
                    m_ExitCodeMin = XmlUtil.ReadValue(reader, ExitCodeMin);
                    ExitCodeMinSet = true;
                    break;

                case nameof(Keys.ExitCodeMax):
                    m_ExitCodeMax = XmlUtil.ReadValue(reader, ExitCodeMax);
                    ExitCodeMaxSet = true;
                    break;

                case nameof(Keys.ComparisonOperator):
                    m_ComparisonOperator = XmlUtil.ReadValue<ExitCodeTestType>(reader, ComparisonOperator);
                    ComparisonOperatorSet = true;
                    break;

                case nameof(Keys.TargetResult):
                    m_TargetResult = XmlUtil.ReadValue(reader, TargetResult);
                    TargetResultSet = true;
                    break;

                case nameof(Keys.CustomEventID):
                    m_CustomEventID = XmlUtil.ReadValue(reader, CustomEventID);
                    CustomEventIDSet = true;
                    break;

                case nameof(Keys.Threshold):
                    m_Threshold = XmlUtil.ReadValue(reader, Threshold);
                    ThresholdSet = true;
                    break;

                case nameof(Keys.ThresholdType):
                    m_ThresholdType = XmlUtil.ReadValue<EventThresholdType>(reader, ThresholdType);
                    ThresholdTypeSet = true;
                    break;

                case nameof(Keys.Sequence):
                    m_Sequence = XmlUtil.ReadValue(reader, Sequence);
                    SequenceSet = true;
                    break;

                case nameof(Keys.CustomEventData):
                    m_CustomEventData = XmlUtil.ReadValue(reader, CustomEventData);
                    CustomEventDataSet = true;
                    break;

                case nameof(Keys.ExitCodeRange):
                    m_ExitCodeRange = XmlUtil.ReadValue(reader, ExitCodeRange);
                    ExitCodeRangeSet = true;
                    break;

                case nameof(Keys.Response):
                    // Related objects go through ReadRelatedDTO, which fills both the field and
                    // its Set flag through out parameters. These cases therefore need no separate
                    // flag assignment.
                    ReadRelatedDTO<ResponseDTO>(context, reader, nameof(Keys.Response), out m_Response, out ResponseSet);
                    break;

                case nameof(Keys.SelectionScript):
                    ReadRelatedDTO<ScriptDTO>(context, reader, nameof(Keys.SelectionScript), out m_SelectionScript, out SelectionScriptSet);
                    break;
                    
                default:
                    // Elements unknown to this class and its base are passed to CustomReadXml, and
                    // its result tells the caller whether the element was handled.
                    return CustomReadXml(context, reader);
            }
            // Reaching here means one of the cases above consumed the element.
            return  true;
        }


        /// <summary>Serializes this object to XML</summary>
        /// <param name="context">The context.</param>
        /// <param name="writer">The writer.</param>
        public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
        {
            // An object already written in this serialization pass is emitted only as a "ref"
            // attribute holding its UniqueID. This keeps a shared object from being written twice
            // and stops endless recursion on cycles. The check has to come before base.WriteXml.
            if (context.WrittenObjects.Contains(this))
            {
                writer.WriteAttributeString("ref", UniqueID.ToString());
                return;
            }

            base.WriteXml(context, writer);
            // After the base has written its part, a reference-only object gets none of its own
            // properties written.
            if (IsReference)  return;

            // Properties are written in a fixed order, each only when its Set flag is true. A
            // value that was set to null or 0 is still written.
            if (EventSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, nameof(Keys.Event), Event);

            if (ExitCodeMinSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, nameof(Keys.ExitCodeMin), ExitCodeMin);

            if (ExitCodeMaxSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, nameof(Keys.ExitCodeMax), ExitCodeMax);

            if (ComparisonOperatorSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, nameof(Keys.ComparisonOperator), ComparisonOperator);

            if (TargetResultSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, nameof(Keys.TargetResult), TargetResult);

            if (CustomEventIDSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, nameof(Keys.CustomEventID), CustomEventID);

            if (ThresholdSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, nameof(Keys.Threshold), Threshold);

            if (ThresholdTypeSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, nameof(Keys.ThresholdType), ThresholdType);

            if (SequenceSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, nameof(Keys.Sequence), Sequence);

            if (CustomEventDataSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, nameof(Keys.CustomEventData), CustomEventData);

            if (ExitCodeRangeSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, nameof(Keys.ExitCodeRange), ExitCodeRange);

            // Related objects are written through WriteRelatedDTO, so the written-objects check
            // applies to them too and an already written Response appears as a reference.
            if (ResponseSet)
                WriteRelatedDTO(context, writer, nameof(Keys.Response), Response);

            if (SelectionScriptSet)
                WriteRelatedDTO(context, writer, nameof(Keys.SelectionScript), SelectionScript);

            // CustomWriteXml runs last, so anything it writes follows every standard element.
            CustomWriteXml(context, writer);
        }
    }
}
