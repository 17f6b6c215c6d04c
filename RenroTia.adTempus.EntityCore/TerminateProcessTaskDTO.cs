/*
 * Serializes a TerminateProcessTask record on top of TaskDTO, adding a process name and an options
 * value of the enum type TerminateProcessTaskOptions. Both fields have Set flags, raised by their
 * setters or by reading. WriteXml writes them only when flagged, after TaskDTO's output, and then
 * calls CustomWriteXml.
 */
using System;
using System.Xml;
using System.Runtime.Serialization;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
    public class TerminateProcessTaskDTO : TaskDTO, System.Xml.Serialization.IXmlSerializable
    {
        private string m_ProcessName;
        public bool ProcessNameSet;
        private TerminateProcessTaskOptions m_Options;
        /// <summary>
        /// The flag, not the value, decides output, so the zero value of Options is written only
        /// when explicitly assigned.
        /// </summary>
        public bool OptionsSet;
        public string ProcessName
        {
            get 
            { 
                return this.m_ProcessName; 
            }
            set 
            { 
                this.m_ProcessName = value;
                this.ProcessNameSet = true;
            }
        }
        public TerminateProcessTaskOptions Options
        {
            get 
            { 
                return this.m_Options; 
            }
            set 
            { 
                this.m_Options = value;
                this.OptionsSet = true;
            }
        }
        public TerminateProcessTaskDTO()
        {
        }

        public override string ClassKeyName
        {
            get
            {
                return "TerminateProcessTask";
            }
        }

        [IgnoreDataMember]
        [System.Xml.Serialization.XmlIgnore]
        public override ClassID CID
        {
            get
            {
                return ClassID.TerminateProcessTask;
            }
        }

        protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
        {
            // TaskDTO sees each element first, so shared task fields such as JobStep never reach
            // the cases below.
            if (base.TryReadXml(context, reader))
            {
                //handled by base class
            }
            else switch (reader.LocalName) 
            {

                case "ProcessName":
                        this.m_ProcessName = XmlUtil.ReadValue(reader, this.ProcessName);
                        this.ProcessNameSet = true;
                        break;
                    case "Options":
                        // The generic argument names the enum type for XmlUtil, matching the
                        // WriteValue call in WriteXml.
                        this.m_Options = XmlUtil.ReadValue<TerminateProcessTaskOptions>(reader, this.Options);
                        this.OptionsSet = true;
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
                return;
            }
            if (this.ProcessNameSet)
            {
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ProcessName", this.ProcessName);
            }
            if (this.OptionsSet)
            {
                XmlUtil.WriteValue<TerminateProcessTaskOptions>(writer, this.TargetDTOVersion, "Options", this.Options);
            }

            // Made here because TaskDTO.WriteXml does not make it, so the custom output appears
            // once, after ProcessName and Options.
            CustomWriteXml(context, writer);
        }

    }
}
