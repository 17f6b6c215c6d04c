/*
 * Carries a schedule record in the XML DTO format: a name, an enabled switch, the UseAsHolidaySet
 * value and a collection of date criteria. Scalar properties raise their Set flag on assignment.
 * DateCriteria raises its flag on assignment or when its getter first creates an empty collection.
 * Reading fills the field and flag for the four element names and passes anything else to
 * CustomReadXml. WriteXml writes only the flagged members, in declaration order, then calls
 * CustomWriteXml.
 */
using System;
using System.Xml;
using System.Runtime.Serialization;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
    public class SharedScheduleDTO : ADTObjectDTO, System.Xml.Serialization.IXmlSerializable
    {
        private string m_Name;
        public bool NameSet;
        private bool m_Enabled;
        /// <summary>
        /// Enabled is a bool, so its unset value is false. This flag tells a deliberate false,
        /// which is written, from one never assigned, which is left out.
        /// </summary>
        public bool EnabledSet;
        private bool m_UseAsHolidaySet;
        /// <summary>
        /// The flag for the UseAsHolidaySet property, following the same name-plus-Set pattern as
        /// the other fields.
        /// </summary>
        public bool UseAsHolidaySetSet;
        private DTOCollection<DateCriterionDTO> m_DateCriteria;
        public bool DateCriteriaSet;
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
        public bool Enabled
        {
            get 
            { 
                return this.m_Enabled; 
            }
            set 
            { 
                this.m_Enabled = value;
                this.EnabledSet = true;
            }
        }
        public bool UseAsHolidaySet
        {
            get 
            { 
                return this.m_UseAsHolidaySet; 
            }
            set 
            { 
                this.m_UseAsHolidaySet = value;
                this.UseAsHolidaySetSet = true;
            }
        }
        public SharedScheduleDTO()
        {
        }

        public override string ClassKeyName
        {
            get
            {
                return "SharedSchedule";
            }
        }

        [IgnoreDataMember]
        [System.Xml.Serialization.XmlIgnore]
        public override ClassID CID
        {
            get
            {
                return ClassID.SharedSchedule;
            }
        }
        public DTOCollection<DateCriterionDTO> DateCriteria
        {  
            get
            {
                // The first get on an object with no criteria creates an empty collection and
                // marks it set. Merely reading DateCriteria therefore makes the next write include
                // an empty DateCriteria element.
                if (this.m_DateCriteria == null)
                {
                    this.m_DateCriteria = new DTOCollection<DateCriterionDTO>();
                    this.DateCriteriaSet = true;
                }
                return this.m_DateCriteria; 
            }
            set 
            { 
                this.m_DateCriteria = value;
                this.DateCriteriaSet = true;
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
                        this.m_Name = XmlUtil.ReadValue(reader, this.Name);
                        this.NameSet = true;
                        break;
                    case "Enabled":
                        this.m_Enabled = XmlUtil.ReadValue(reader, this.Enabled);
                        this.EnabledSet = true;
                        break;
                    case "UseAsHolidaySet":
                        this.m_UseAsHolidaySet = XmlUtil.ReadValue(reader, this.UseAsHolidaySet);
                        this.UseAsHolidaySetSet = true;
                        break;
                    case "DateCriteria":
                        
                        // The collection and its flag are filled through out parameters, so the
                        // lazy getter is not involved while reading.
                        this.ReadRelatedCollection<DateCriterionDTO>(context, reader, "DateCriteria", out this.m_DateCriteria, out this.DateCriteriaSet);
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
            if (this.NameSet)
            {
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "Name", this.Name);
            }
            if (this.EnabledSet)
            {
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "Enabled", this.Enabled);
            }
            if (this.UseAsHolidaySetSet)
            {
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "UseAsHolidaySet", this.UseAsHolidaySet);
            }
            if (this.DateCriteriaSet)
            {
                // Read through the property: if the collection was assigned null, the getter
                // creates an empty one here, and that empty collection is what gets written.
                this.WriteRelatedCollection<DateCriterionDTO>(context, writer, "DateCriteria", this.DateCriteria);
            }

            CustomWriteXml(context, writer);
        }

    }
}
