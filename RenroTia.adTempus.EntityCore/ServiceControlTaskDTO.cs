/*
 * Describes a service control task for the XML DTO format, built on TaskDTO. It holds the service
 * name, the startup parameters, the control type and options as enums, and a target computer. Each
 * property setter raises its own Set flag, and reading raises the flag when an element of that
 * name appears. WriteXml runs TaskDTO's output first and stops there for an object already written
 * or marked as a reference. Otherwise it writes only the flagged fields, in a fixed order, and
 * ends with CustomWriteXml.
 */
using System;
using System.Xml;
using System.Runtime.Serialization;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
    public class ServiceControlTaskDTO : TaskDTO, System.Xml.Serialization.IXmlSerializable
    {
        private string m_ServiceName;
        /// <summary>
        /// Each ...Set flag stays false until its property is assigned or read from XML. A default
        /// value, such as null or the zero enum value, is therefore left out of the output unless
        /// it was given explicitly.
        /// </summary>
        public bool ServiceNameSet;
        private string m_StartupParameters;
        public bool StartupParametersSet;
        private ServiceControlType m_ControlType;
        public bool ControlTypeSet;
        private ServiceControlOptions m_Options;
        public bool OptionsSet;
        private string m_TargetComputer;
        public bool TargetComputerSet;
        public string ServiceName
        {
            get 
            { 
                return this.m_ServiceName; 
            }
            set 
            { 
                this.m_ServiceName = value;
                this.ServiceNameSet = true;
            }
        }
        public string StartupParameters
        {
            get 
            { 
                return this.m_StartupParameters; 
            }
            set 
            { 
                this.m_StartupParameters = value;
                this.StartupParametersSet = true;
            }
        }
        public ServiceControlType ControlType
        {
            get 
            { 
                return this.m_ControlType; 
            }
            set 
            { 
                this.m_ControlType = value;
                this.ControlTypeSet = true;
            }
        }
        public ServiceControlOptions Options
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
        public string TargetComputer
        {
            get 
            { 
                return this.m_TargetComputer; 
            }
            set 
            { 
                this.m_TargetComputer = value;
                this.TargetComputerSet = true;
            }
        }
        public ServiceControlTaskDTO()
        {
        }

        public override string ClassKeyName
        {
            get
            {
                return "ServiceControlTask";
            }
        }

        [IgnoreDataMember]
        [System.Xml.Serialization.XmlIgnore]
        public override ClassID CID
        {
            get
            {
                return ClassID.ServiceControlTask;
            }
        }

        protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
        {
            // TaskDTO gets the first chance at every element, so shared task fields such as
            // JobStep are handled before the names below are tried.
            if (base.TryReadXml(context, reader))
            {
                //handled by base class
            }
            else switch (reader.LocalName) 
            {

                case "ServiceName":
                        this.m_ServiceName = XmlUtil.ReadValue(reader, this.ServiceName);
                        this.ServiceNameSet = true;
                        break;
                    case "StartupParameters":
                        this.m_StartupParameters = XmlUtil.ReadValue(reader, this.StartupParameters);
                        this.StartupParametersSet = true;
                        break;
                    case "ControlType":
                        this.m_ControlType = XmlUtil.ReadValue<ServiceControlType>(reader, this.ControlType);
                        this.ControlTypeSet = true;
                        break;
                    case "Options":
                        this.m_Options = XmlUtil.ReadValue<ServiceControlOptions>(reader, this.Options);
                        this.OptionsSet = true;
                        break;
                    case "TargetComputer":
                        this.m_TargetComputer = XmlUtil.ReadValue(reader, this.TargetComputer);
                        this.TargetComputerSet = true;
                        break;
                    default:
                // Names matched neither by TaskDTO nor by the cases above land here, and the
                // result of CustomReadXml becomes this method's answer.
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

            // TaskDTO.WriteXml writes the shared task fields but does not call CustomWriteXml
            // itself, so that call is made at the end of this method.
            base.WriteXml(context, writer);

            //no further data for relations to known entities
            if (this.IsReference)
            {
                return;
            }
            // Fields go out in this order: ServiceName, StartupParameters, ControlType, Options,
            // TargetComputer, each only when flagged. For example, a task with only ServiceName
            // and ControlType assigned writes just those two elements.
            if (this.ServiceNameSet)
            {
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ServiceName", this.ServiceName);
            }
            if (this.StartupParametersSet)
            {
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "StartupParameters", this.StartupParameters);
            }
            if (this.ControlTypeSet)
            {
                XmlUtil.WriteValue<ServiceControlType>(writer, this.TargetDTOVersion, "ControlType", this.ControlType);
            }
            if (this.OptionsSet)
            {
                XmlUtil.WriteValue<ServiceControlOptions>(writer, this.TargetDTOVersion, "Options", this.Options);
            }
            if (this.TargetComputerSet)
            {
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "TargetComputer", this.TargetComputer);
            }

            // Made here, after this class's fields, so the custom output is written once and comes
            // last.
            CustomWriteXml(context, writer);
        }

    }
}
