/*
 * Carries a security template in the XML DTO format: a name plus an optional link to a parent
 * template of the same type. Each setter raises a matching Set flag, and WriteXml writes a field
 * only when its flag is true, so fields never assigned are left out. Reading fills the field and
 * its flag for Name and ParentTemplate and hands any other element to CustomReadXml.
 */
using System;
using System.Xml;
using System.Runtime.Serialization;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
    public class SecurityTemplateDTO : ADTObjectDTO, System.Xml.Serialization.IXmlSerializable
    {
        private string m_Name;
        /// <summary>
        /// Kept apart from m_Name, so a name explicitly assigned as null can be told from one never
        /// touched.
        /// </summary>
        public bool NameSet;
        private SecurityTemplateDTO m_ParentTemplate;
        public bool ParentTemplateSet;
        public SecurityTemplateDTO()
        {
        }

        public override string ClassKeyName
        {
            get
            {
                return "SecurityTemplate";
            }
        }

        [IgnoreDataMember]
        [System.Xml.Serialization.XmlIgnore]
        public override ClassID CID
        {
            get
            {
                return ClassID.SecurityTemplate;
            }
        }
        public string Name
        {
            get 
            { 
                return this.m_Name; 
            }
            set 
            { 
                this.m_Name = value;
                this.NameSet = true;
            }
        }
        public SecurityTemplateDTO ParentTemplate
        {
            get 
            { 
                return this.m_ParentTemplate; 
            }
            set 
            { 
                this.m_ParentTemplate = value;
                this.ParentTemplateSet = true;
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

                case "Name":
                        // The field is assigned directly, bypassing the setter, so the flag has to
                        // be raised by hand on the next line.
                        this.m_Name = XmlUtil.ReadValue(reader, this.Name);
                        this.NameSet = true;
                        break;
                    case "ParentTemplate":
                        
                        // The related template and its flag both come back through out parameters,
                        // so ReadRelatedDTO decides both.
                        this.ReadRelatedDTO<SecurityTemplateDTO>(context, reader, "ParentTemplate", out this.m_ParentTemplate, out this.ParentTemplateSet);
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
                // An object marked IsReference stops after the base output, so Name and
                // ParentTemplate are not written even when their flags are set.
                return;
            }
            if (this.NameSet)
            {
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "Name", this.Name);
            }
            if (this.ParentTemplateSet)
            {
                this.WriteRelatedDTO(context, writer, "ParentTemplate", this.ParentTemplate);
            }

            CustomWriteXml(context, writer);
        }

    }
}
