/*
 * Describes a computer-monitor trigger as a partly filled record built on TriggerDTO. It holds a
 * target, monitor type, response matching, timing values, a save location and a linked credential
 * profile. Each value carries a ...Set flag raised by its setter or by TryReadXml, and WriteXml
 * writes only flagged values after the base trigger content. Credentials differs from the rest: it
 * is a related DTO read through ReadRelatedDTO and written through WriteRelatedDTO, not as a
 * simple XmlUtil value.
 */
using System;
using System.Runtime.Serialization;
using System.Xml;
using System.Xml.Serialization;

using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
    public class ComputerMonitorDTO : TriggerDTO
    {
        private ComputerMonitorOptions m_TriggerOptions;
        public bool TriggerOptionsSet;
        private string m_Target;
        public bool TargetSet;
        private ComputerMonitorType m_MonitorType;
        public bool MonitorTypeSet;
        private CMResponseMatchOptions m_MatchOptions;
        public bool MatchOptionsSet;
        /// <summary>
        /// TestInterval, WaitTimeout and GracePeriod are plain ints. This class enforces no unit or
        /// range, and once flagged a zero is written like any other value.
        /// </summary>
        private int m_TestInterval;
        public bool TestIntervalSet;
        private int m_WaitTimeout;
        public bool WaitTimeoutSet;
        private int m_GracePeriod;
        public bool GracePeriodSet;
        private string m_MatchText;
        public bool MatchTextSet;
        private string m_SaveToLocation;
        public bool SaveToLocationSet;
        /// <summary>
        /// Holds another DTO instance rather than a simple value, so this object links to a
        /// separate credential profile object.
        /// </summary>
        private CredentialProfileDTO m_Credentials;
        public bool CredentialsSet;

        /// <summary>
        /// Every setter stores the value and raises its flag. The getter returns the field either
        /// way, so an unflagged value reads as its default but is left out by WriteXml.
        /// </summary>
        public ComputerMonitorOptions TriggerOptions
        {
            get { return m_TriggerOptions; }
            set { m_TriggerOptions = value; TriggerOptionsSet = true; }
        }

        public string Target
        {
            get { return m_Target; }
            set { m_Target = value; TargetSet = true; }
        }

        public ComputerMonitorType MonitorType
        {
            get { return m_MonitorType; }
            set { m_MonitorType = value; MonitorTypeSet = true; }
        }

        public CMResponseMatchOptions MatchOptions
        {
            get { return m_MatchOptions; }
            set { m_MatchOptions = value; MatchOptionsSet = true; }
        }

        public int TestInterval
        {
            get { return m_TestInterval; }
            set { m_TestInterval = value; TestIntervalSet = true; }
        }

        public int WaitTimeout
        {
            get { return m_WaitTimeout; }
            set { m_WaitTimeout = value; WaitTimeoutSet = true; }
        }

        public int GracePeriod
        {
            get { return m_GracePeriod; }
            set { m_GracePeriod = value; GracePeriodSet = true; }
        }

        public string MatchText
        {
            get { return m_MatchText; }
            set { m_MatchText = value; MatchTextSet = true; }
        }

        public string SaveToLocation
        {
            get { return m_SaveToLocation; }
            set { m_SaveToLocation = value; SaveToLocationSet = true; }
        }

        public override string ClassKeyName
        {
            get { return "ComputerMonitor"; }
        }

        /// <summary>
        /// Fixed to ClassID.ComputerMonitor, with no setter or flag. The two attributes keep it out
        /// of data-contract and XmlSerializer output, and this class's WriteXml does not write it
        /// either.
        /// </summary>
        [IgnoreDataMember]
        [XmlIgnore]
        public override ClassID CID
        {
            get { return ClassID.ComputerMonitor; }
        }

        public CredentialProfileDTO Credentials
        {
            get { return m_Credentials; }
            set { m_Credentials = value; CredentialsSet = true; }
        }

        /// <summary>
        /// Base trigger elements are tried first. Only names the base reader does not consume reach
        /// the switch, and names the switch does not list go to CustomReadXml.
        /// </summary>
        protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
        {
            if (base.TryReadXml(context, reader))
                return true;
            switch (reader.LocalName)
            {
                case "TriggerOptions":
                    m_TriggerOptions = XmlUtil.ReadValue<ComputerMonitorOptions>(reader, this.TriggerOptions);
                    TriggerOptionsSet = true;
                    return true;
                case "Target":
                    m_Target = XmlUtil.ReadValue(reader, this.Target);
                    TargetSet = true;
                    return true;
                case "MonitorType":
                    m_MonitorType = XmlUtil.ReadValue<ComputerMonitorType>(reader, this.MonitorType);
                    MonitorTypeSet = true;
                    return true;
                case "MatchOptions":
                    m_MatchOptions = XmlUtil.ReadValue<CMResponseMatchOptions>(reader, this.MatchOptions);
                    MatchOptionsSet = true;
                    return true;
                case "TestInterval":
                    m_TestInterval = XmlUtil.ReadValue(reader, this.TestInterval);
                    TestIntervalSet = true;
                    return true;
                case "WaitTimeout":
                    m_WaitTimeout = XmlUtil.ReadValue(reader, this.WaitTimeout);
                    WaitTimeoutSet = true;
                    return true;
                case "GracePeriod":
                    m_GracePeriod = XmlUtil.ReadValue(reader, this.GracePeriod);
                    GracePeriodSet = true;
                    return true;
                case "MatchText":
                    m_MatchText = XmlUtil.ReadValue(reader, this.MatchText);
                    MatchTextSet = true;
                    return true;
                case "SaveToLocation":
                    m_SaveToLocation = XmlUtil.ReadValue(reader, this.SaveToLocation);
                    SaveToLocationSet = true;
                    return true;
                case "Credentials":
                    // ReadRelatedDTO fills both the field and its flag through out parameters,
                    // which C# requires it to assign. For that reason this case does not raise the
                    // flag itself, unlike the other cases.
                    this.ReadRelatedDTO<CredentialProfileDTO>(context, reader, "Credentials", out m_Credentials, out CredentialsSet);
                    return true;
                default:
                    return CustomReadXml(context, reader);
            }
        }

        public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
        {
            // An instance already in context.WrittenObjects is emitted only as a ref attribute
            // with its UniqueID, which keeps a shared object from being written in full twice.
            if (context.WrittenObjects.Contains(this))
            {
                writer.WriteAttributeString("ref", UniqueID.ToString());
                return;
            }

            base.WriteXml(context, writer);

            // Reference objects stop after the base content, so neither the monitor settings nor
            // any custom content follow.
            if (IsReference)
                return;
            // Example: an instance with only Target = "srv1" and TestInterval = 30 assigned emits
            // Target, then TestInterval, and skips the other eight values. Elements always appear
            // in the fixed order of these checks.
            if (TriggerOptionsSet)
                XmlUtil.WriteValue<ComputerMonitorOptions>(writer, TargetDTOVersion, "TriggerOptions", TriggerOptions);
            if (TargetSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, "Target", Target);
            if (MonitorTypeSet)
                XmlUtil.WriteValue<ComputerMonitorType>(writer, TargetDTOVersion, "MonitorType", MonitorType);
            if (MatchOptionsSet)
                XmlUtil.WriteValue<CMResponseMatchOptions>(writer, TargetDTOVersion, "MatchOptions", MatchOptions);
            if (TestIntervalSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, "TestInterval", TestInterval);
            if (WaitTimeoutSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, "WaitTimeout", WaitTimeout);
            if (GracePeriodSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, "GracePeriod", GracePeriod);
            if (MatchTextSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, "MatchText", MatchText);
            if (SaveToLocationSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, "SaveToLocation", SaveToLocation);
            // The linked profile goes through WriteRelatedDTO with the shared context rather than
            // XmlUtil, which mirrors the ReadRelatedDTO call on the read side.
            if (CredentialsSet)
                WriteRelatedDTO(context, writer, "Credentials", Credentials);
            
            // Extension content is written last, after Credentials.
            CustomWriteXml(context, writer);
        }
    }
}
