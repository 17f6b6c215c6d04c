/*
 * Holds a time criterion's scalar and related members and moves them to and from XML. Each member
 * has a private field and a public Set flag. The setters and TryReadXml raise that flag, and
 * WriteXml writes only flagged members, so the DTO carries just what was assigned or read.
 * TryReadXml handles one element at a time by local name, after the base class has had the first
 * chance at it.
 */
using System.Xml;
using RenroTia.adTempus.Shared;


namespace RenroTia.adTempus.EntityCore
{
    public partial class TimeCriterionDTO: ADTObjectDTO, System.Xml.Serialization.IXmlSerializable
    {
    
    private TimeCriterionType m_CriterionType;
			public bool CriterionTypeSet;
		/// <summary>
		/// Interval, IntervalType, StartTime and EndTime are nullable, so assigning null still
		/// raises the flag and hands null to XmlUtil.WriteValue.
		/// </summary>
		private int? m_Interval;
			public bool IntervalSet;
		private DayTimeInterval? m_IntervalType;
			public bool IntervalTypeSet;
		private System.DateTime? m_StartTime;
			public bool StartTimeSet;
		private System.DateTime? m_EndTime;
			public bool EndTimeSet;
		private int m_StartWithin;
			public bool StartWithinSet;
		private bool m_AllowEarlyStart;
			public bool AllowEarlyStartSet;
		#region Getters And Setters
            public TimeCriterionType CriterionType
            {
                get { return m_CriterionType; }
                set { m_CriterionType = value; CriterionTypeSet = true; }
            }
            public int? Interval
            {
                get { return m_Interval; }
                set { m_Interval = value; IntervalSet = true; }
            }
            public DayTimeInterval? IntervalType
            {
                get { return m_IntervalType; }
                set { m_IntervalType = value; IntervalTypeSet = true; }
            }
            public System.DateTime? StartTime
            {
                get { return m_StartTime; }
                set { m_StartTime = value; StartTimeSet = true; }
            }
            public System.DateTime? EndTime
            {
                get { return m_EndTime; }
                set { m_EndTime = value; EndTimeSet = true; }
            }
            public int StartWithin
            {
                get { return m_StartWithin; }
                set { m_StartWithin = value; StartWithinSet = true; }
            }
            public bool AllowEarlyStart
            {
                get { return m_AllowEarlyStart; }
                set { m_AllowEarlyStart = value; AllowEarlyStartSet = true; }
            }
		#endregion
        
        private DTOCollection<SpecifyTimeCriterionTimeValueDTO> m_Times;
                        public bool TimesSet;
                        private ScheduleDTO m_Schedule;
                        public bool ScheduleSet;

		public TimeCriterionDTO()
		{
		}
        /// <summary>
        /// CID is computed and excluded from both data-contract and XmlSerializer handling; it
        /// always reports ClassID.TimeCriterion.
        /// </summary>
        [System.Runtime.Serialization.IgnoreDataMember]
        [System.Xml.Serialization.XmlIgnore]
       public override ClassID CID
            {
            get
            {
                return ClassID.TimeCriterion;
            }
        }
        		#region XmlSerializable
		/// <summary>
		/// Returns true when the current element was consumed; a false from the final CustomReadXml
		/// call leaves the element unclaimed by this class.
		/// </summary>
		override protected bool TryReadXml(DTOSerializationContext context, XmlReader reader)
		{
			// Base members are matched first, so a base element with the same local name as one
			// below would never reach this switch.
			if (base.TryReadXml(context, reader))
			{
				return true;
			}
			switch(reader.LocalName)
			{
				                case "CriterionType":
                    // Fields are assigned directly rather than through the setters, so each case
                    // raises its flag by hand.
                    m_CriterionType = XmlUtil.ReadValue<TimeCriterionType>(reader, CriterionType);
                    CriterionTypeSet = true;
                    return true;
    				                case "Interval":
                    m_Interval = XmlUtil.ReadValue(reader, Interval);
                    IntervalSet = true;
                    return true;
    				                case "IntervalType":
                    m_IntervalType = XmlUtil.ReadValue<DayTimeInterval>(reader, IntervalType);
                    IntervalTypeSet = true;
                    return true;
    				                case "StartTime":
                    m_StartTime = XmlUtil.ReadValue(reader, StartTime);
                    StartTimeSet = true;
                    return true;
    				                case "EndTime":
                    m_EndTime = XmlUtil.ReadValue(reader, EndTime);
                    EndTimeSet = true;
                    return true;
    				                case "StartWithin":
                    m_StartWithin = XmlUtil.ReadValue(reader, StartWithin);
                    StartWithinSet = true;
                    return true;
    				                case "AllowEarlyStart":
                    m_AllowEarlyStart = XmlUtil.ReadValue(reader, AllowEarlyStart);
                    AllowEarlyStartSet = true;
                    return true;
    				                case "Schedule":
                    // Related objects are read through ReadRelatedDTO, which fills both the field
                    // and its Set flag through out parameters.
                    this.ReadRelatedDTO<ScheduleDTO>(context, reader, "Schedule", out m_Schedule, out ScheduleSet);
                    return true;
    				                case "Times":
                    this.ReadRelatedCollection<SpecifyTimeCriterionTimeValueDTO>(context, reader, "Times", out m_Times, out TimesSet);
                    return true;
    				default:
					return CustomReadXml(context, reader);
			}
		}
		override public void WriteXml(DTOSerializationContext context, XmlWriter writer)
		{
			// An object already in context.WrittenObjects is written only as a ref attribute
			// holding its UniqueID, with no base content or members.
			if(context.WrittenObjects.Contains(this))
			{
				writer.WriteAttributeString("ref", this.UniqueID.ToString());
				return;
			}
			base.WriteXml(context, writer);
			// When IsReference is true after base.WriteXml has run, this class's own members are
			// skipped.
			if(IsReference)
			{
				return;
			}
			// The order here fixes the element order in the output. For example, a DTO with only
			// Interval = 5 assigned writes its base content and then just the Interval value.
			if (CriterionTypeSet)
			{
				XmlUtil.WriteValue<TimeCriterionType>(writer, TargetDTOVersion, "CriterionType", CriterionType);
			}
			if (IntervalSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "Interval", Interval);
			}
			if (IntervalTypeSet)
			{
				XmlUtil.WriteValue<DayTimeInterval>(writer, TargetDTOVersion, "IntervalType", IntervalType);
			}
			if (StartTimeSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "StartTime", StartTime);
			}
			if (EndTimeSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "EndTime", EndTime);
			}
			if (StartWithinSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "StartWithin", StartWithin);
			}
			if (AllowEarlyStartSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "AllowEarlyStart", AllowEarlyStart);
			}
			if (ScheduleSet)
			{
                WriteRelatedDTO(context, writer, "Schedule", this.Schedule);
			}
			// If Times was set to null, this.Times rebuilds an empty collection through the lazy
			// getter, so an empty collection is written rather than null.
			if (TimesSet)
			{
                this.WriteRelatedCollection<SpecifyTimeCriterionTimeValueDTO>(context, writer, "Times", this.Times);
			}
			CustomWriteXml(context, writer);
		}
		#endregion
        
        
    }
}
