/*
 * Serializes a StartupTrigger record on top of TriggerDTO, holding three int settings:
 * TriggerOptions, ExecutionOptions and Delay. Each has a Set flag, raised by its setter or when
 * its element is read. WriteXml writes only the flagged values, in that order, after the
 * TriggerDTO output and before CustomWriteXml. Elements the base does not take and that match none
 * of the three names go to CustomReadXml.
 */
using System;
using System.Xml;
using System.Runtime.Serialization;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
    public class StartupTriggerDTO : TriggerDTO, System.Xml.Serialization.IXmlSerializable
    {
        private int m_TriggerOptions;
        /// <summary>
        /// Stored as plain int rather than an enum, so no enum type is named in the XmlUtil calls
        /// that read and write it.
        /// </summary>
        public bool TriggerOptionsSet;
        private int m_ExecutionOptions;
        public bool ExecutionOptionsSet;
        private int m_Delay;
        /// <summary>
        /// Raised even when Delay is set to 0, so an explicit zero is written while an untouched
        /// Delay is left out.
        /// </summary>
        public bool DelaySet;
        public int TriggerOptions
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
        public int ExecutionOptions
        {
            get 
            { 
                return this.m_ExecutionOptions; 
            }
            set 
            { 
                this.m_ExecutionOptions = value;
                this.ExecutionOptionsSet = true;
            }
        }
        public int Delay
        {
            get 
            { 
                return this.m_Delay; 
            }
            set 
            { 
                this.m_Delay = value;
                this.DelaySet = true;
            }
        }
        public StartupTriggerDTO()
        {
        }

        public override string ClassKeyName
        {
            get
            {
                return "StartupTrigger";
            }
        }

        [IgnoreDataMember]
        [System.Xml.Serialization.XmlIgnore]
        public override ClassID CID
        {
            get
            {
                return ClassID.StartupTrigger;
            }
        }

        protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
        {
            if (base.TryReadXml(context, reader))
            {
                //handled by base class
            }
            else switch (reader.LocalName) 
            {

                case "TriggerOptions":
                        // Read into the field directly, bypassing the setter, so the flag is set
                        // by hand on the next line.
                        this.m_TriggerOptions = XmlUtil.ReadValue(reader, this.TriggerOptions);
                        this.TriggerOptionsSet = true;
                        break;
                    case "ExecutionOptions":
                        this.m_ExecutionOptions = XmlUtil.ReadValue(reader, this.ExecutionOptions);
                        this.ExecutionOptionsSet = true;
                        break;
                    case "Delay":
                        this.m_Delay = XmlUtil.ReadValue(reader, this.Delay);
                        this.DelaySet = true;
                        break;
                    default:
                return CustomReadXml(context, reader);
            }

            return true;
        }

        public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
        {
            //Write a reference instead if already written
            if (context.WrittenObjects.Contains(this))
            {
                writer.WriteAttributeString("ref", this.UniqueID.ToString());
                return;
            }

            base.WriteXml(context, writer);

            //no further data for relations to known entities
            if (this.IsReference)
            {
                // A reference object ends after the TriggerDTO output, so none of the three values
                // is written, even if flagged.
                return;
            }
            if (this.TriggerOptionsSet)
            {
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "TriggerOptions", this.TriggerOptions);
            }
            if (this.ExecutionOptionsSet)
            {
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ExecutionOptions", this.ExecutionOptions);
            }
            if (this.DelaySet)
            {
                // Example: a trigger with only Delay = 30 assigned writes just a Delay element
                // here, followed by the custom data.
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "Delay", this.Delay);
            }

            CustomWriteXml(context, writer);
        }

    }
}
