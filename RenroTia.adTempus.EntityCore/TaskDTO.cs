/*
 * Abstract base for the task DTOs. It carries the fields shared by tasks: the user interface
 * extension ID and data, a description override and a related JobStepDTO. It reads and writes them
 * in the XML DTO format. Derived tasks call its TryReadXml first and its WriteXml before writing
 * their own fields. Unlike the concrete DTOs, its WriteXml does not end with CustomWriteXml;
 * ServiceControlTaskDTO and TerminateProcessTaskDTO make that call after their own fields.
 */
using System;
using System.Xml;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
    /// <summary>
    /// Declares no CID. ClassKeyName returns "Task" unless overridden, as both task DTOs beside it
    /// do.
    /// </summary>
    public abstract class TaskDTO : ADTObjectDTO, System.Xml.Serialization.IXmlSerializable
    {
        private string m_UserInterfaceExtensionID;
        public bool UserInterfaceExtensionIDSet;
        private string m_UserInterfaceExtensionData;
        public bool UserInterfaceExtensionDataSet;
        private string m_DescriptionOverride;
        public bool DescriptionOverrideSet;
        private JobStepDTO m_JobStep;
        /// <summary>
        /// Kept apart from m_JobStep, so a JobStep explicitly assigned null can be told from one
        /// never assigned.
        /// </summary>
        public bool JobStepSet;
        public string UserInterfaceExtensionID
        {
            get 
            { 
                return this.m_UserInterfaceExtensionID; 
            }
            set 
            { 
                this.m_UserInterfaceExtensionID = value;
                this.UserInterfaceExtensionIDSet = true;
            }
        }
        public string UserInterfaceExtensionData
        {
            get 
            { 
                return this.m_UserInterfaceExtensionData; 
            }
            set 
            { 
                this.m_UserInterfaceExtensionData = value;
                this.UserInterfaceExtensionDataSet = true;
            }
        }
        public string DescriptionOverride
        {
            get 
            { 
                return this.m_DescriptionOverride; 
            }
            set 
            { 
                this.m_DescriptionOverride = value;
                this.DescriptionOverrideSet = true;
            }
        }
        public TaskDTO()
        {
        }

        public override string ClassKeyName
        {
            get
            {
                return "Task";
            }
        }

        public JobStepDTO JobStep
        {
            get 
            { 
                return this.m_JobStep; 
            }
            set 
            { 
                this.m_JobStep = value;
                this.JobStepSet = true;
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

                case "UserInterfaceExtensionID":
                        this.m_UserInterfaceExtensionID = XmlUtil.ReadValue(reader, this.UserInterfaceExtensionID);
                        this.UserInterfaceExtensionIDSet = true;
                        break;
                    case "UserInterfaceExtensionData":
                        this.m_UserInterfaceExtensionData = XmlUtil.ReadValue(reader, this.UserInterfaceExtensionData);
                        this.UserInterfaceExtensionDataSet = true;
                        break;
                    case "DescriptionOverride":
                        this.m_DescriptionOverride = XmlUtil.ReadValue(reader, this.DescriptionOverride);
                        this.DescriptionOverrideSet = true;
                        break;
                    case "JobStep":
                        
                        // The related step and its flag both come back through out parameters from
                        // ReadRelatedDTO.
                        this.ReadRelatedDTO<JobStepDTO>(context, reader, "JobStep", out this.m_JobStep, out this.JobStepSet);
                        break;
                    default:
                // Elements outside the base and the four names here go to CustomReadXml. It is
                // virtual, so an override in the concrete task class is the one called.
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
                // Reference objects stop after the base output, skipping all four task fields.
                return;
            }
            if (this.UserInterfaceExtensionIDSet)
            {
                // Each string field is written only when its flag is set, so an untouched null
                // string adds no element.
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "UserInterfaceExtensionID", this.UserInterfaceExtensionID);
            }
            if (this.UserInterfaceExtensionDataSet)
            {
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "UserInterfaceExtensionData", this.UserInterfaceExtensionData);
            }
            if (this.DescriptionOverrideSet)
            {
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "DescriptionOverride", this.DescriptionOverride);
            }
            if (this.JobStepSet)
            {
                // Written last, after the three string fields, so the job step element follows the
                // description override.
                this.WriteRelatedDTO(context, writer, "JobStep", this.JobStep);
            }

        }

    }
}
