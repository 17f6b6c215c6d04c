/*
 * Adds a job trigger's options, delay and collection of targets to the TriggerDTO fields and reads
 * and writes them as XML elements. Each value has a public Set flag that its setter turns on.
 * WriteXml writes only flagged values, after the base class's part and only when the object is not
 * a reference.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using System.Runtime.Serialization;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
    public class JobTriggerDTO : TriggerDTO, IXmlSerializable
    {
        private JobTriggerOptions m_TriggerOptions;
        public bool TriggerOptionsSet;
        private Int32 m_TriggerDelay;
        public bool TriggerDelaySet;
        private DTOCollection<JobTriggerTargetDTO> m_Targets;
        public bool TargetsSet;

        public JobTriggerOptions TriggerOptions
        {
            get
            {
                return this.m_TriggerOptions;
            }
            set
            {
                this.m_TriggerOptions = value;
                this.TriggerOptionsSet = true;
            }
        }

        public Int32 TriggerDelay
        {
            get
            {
                return this.m_TriggerDelay;
            }
            set
            {
                this.m_TriggerDelay = value;
                this.TriggerDelaySet = true;
            }
        }

        public JobTriggerDTO()
        {
        }

        public override String ClassKeyName
        {
            get { return "JobTrigger"; }
        }

		[IgnoreDataMember]
        [XmlIgnore()]
        public override ClassID CID
        {
            get { return ClassID.JobTrigger; }
        }

        /// <summary>
        /// The getter creates an empty target collection on first read and sets TargetsSet, so
        /// reading Targets alone is enough to have an empty collection written.
        /// </summary>
        public DTOCollection<JobTriggerTargetDTO> Targets
        {
            get
            {
                if (this.m_Targets == null)
                {
                    this.m_Targets = new DTOCollection<JobTriggerTargetDTO>();
                    this.TargetsSet = true;
                }
                return this.m_Targets;
            }

            set
            {
                this.m_Targets = value;
                this.TargetsSet = true;
            }
        }

        /// <summary>
        /// TriggerDTO gets the first chance at each element. Only names it declines reach this
        /// switch, and unknown names go to CustomReadXml.
        /// </summary>
        protected override Boolean TryReadXml(DTOSerializationContext context, XmlReader reader)
        {
            if (base.TryReadXml(context, reader)) return true;

            switch (reader.LocalName)
            {
                case "TriggerOptions":
                    this.TriggerOptions = XmlUtil.ReadValue<JobTriggerOptions>(reader, this.TriggerOptions);
                    this.TriggerOptionsSet = true;
                    return true;

                case "TriggerDelay":
                    this.TriggerDelay = XmlUtil.ReadValue<Int32>(reader, this.TriggerDelay);
                    this.TriggerDelaySet = true;
                    return true;

                case "Targets":
                    // The out parameter replaces m_Targets outright rather than adding to a
                    // collection the getter created earlier.
                    ReadRelatedCollection(context, reader, "Targets", out this.m_Targets, out this.TargetsSet);
                    return true;

                default:
                    return CustomReadXml(context, reader);
            }
        }

        /// <summary>
        /// An instance already in context.WrittenObjects is reduced to a ref attribute with its
        /// UniqueID before the base class writes anything.
        /// </summary>
        public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
        {
            if (context.WrittenObjects.Contains(this))
            {
                writer.WriteAttributeString("ref", this.UniqueID.ToString());
                return;
            }

            base.WriteXml(context, writer);

            // When the base class marks the object as a reference, the options, delay and targets
            // are left out.
            if (this.IsReference) return;

            if (this.TriggerOptionsSet) XmlUtil.WriteValue(writer, this.TargetDTOVersion, "TriggerOptions", this.TriggerOptions);
            if (this.TriggerDelaySet) XmlUtil.WriteValue(writer, this.TargetDTOVersion, "TriggerDelay", this.TriggerDelay);
            if (this.TargetsSet) WriteRelatedCollection(context, writer, "Targets", this.Targets);

            CustomWriteXml(context, writer);
        }
    }
}
