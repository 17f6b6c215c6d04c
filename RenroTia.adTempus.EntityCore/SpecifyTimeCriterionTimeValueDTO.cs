/*
 * Wraps a single DateTime, TimeValue, for the XML DTO format, deriving from DTOBase rather than
 * ADTObjectDTO and declaring no CID. Both the setter and the reader raise TimeValueSet. WriteXml
 * writes the value only when that flag is true, after the base output and before CustomWriteXml.
 */
using System;
using System.Xml;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
    public class SpecifyTimeCriterionTimeValueDTO : DTOBase, System.Xml.Serialization.IXmlSerializable
    {
        private DateTime m_TimeValue;
        /// <summary>
        /// An unassigned TimeValue holds DateTime.MinValue. Leaving this flag false keeps that
        /// minimum date out of the output.
        /// </summary>
        public bool TimeValueSet;
        public DateTime TimeValue
        {
            get 
            { 
                return this.m_TimeValue; 
            }
            set 
            { 
                this.m_TimeValue = value;
                this.TimeValueSet = true;
            }
        }
        public SpecifyTimeCriterionTimeValueDTO()
        {
        }

        public override string ClassKeyName
        {
            get
            {
                return "SpecifyTimeCriterionTimeValue";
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

                case "TimeValue":
                        this.m_TimeValue = XmlUtil.ReadValue(reader, this.TimeValue);
                        this.TimeValueSet = true;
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
                // A reference object keeps only the base output, even when TimeValueSet is true.
                return;
            }
            if (this.TimeValueSet)
            {
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "TimeValue", this.TimeValue);
            }

            CustomWriteXml(context, writer);
        }

    }
}
