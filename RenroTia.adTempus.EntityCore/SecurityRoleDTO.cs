/*
 * Carries a security role in the XML DTO format, adding one field, MemberCount, to what
 * SecurityEntityDTO already reads and writes. On reading, the base class sees each element first
 * and anything left goes to CustomReadXml. On writing, the base output comes first, then
 * CustomWriteXml.
 */
using System;
using System.Xml;
using System.Runtime.Serialization;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
    public class SecurityRoleDTO : SecurityEntityDTO, System.Xml.Serialization.IXmlSerializable
    {
        /// <summary>
        /// A plain field with no Set flag, so a count that was never assigned is still written, as
        /// 0.
        /// </summary>
        public int MemberCount;
        public SecurityRoleDTO()
        {
        }

        public override string ClassKeyName
        {
            get
            {
                return "SecurityRole";
            }
        }

        [IgnoreDataMember]
        [System.Xml.Serialization.XmlIgnore]
        public override ClassID CID
        {
            get
            {
                return ClassID.SecurityRole;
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
                default:
                // The switch has no cases of its own, so every element the base does not claim
                // goes to CustomReadXml, and that call's result is returned.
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

            CustomWriteXml(context, writer);
        }

        protected override bool CustomReadXml(DTOSerializationContext context, XmlReader reader)
        {
            // The base custom elements take priority; the name is checked against MemberCount only
            // when the base returns false.
            if (base.CustomReadXml(context, reader))
            {
                return true;
            }
            else
            {
                switch (reader.LocalName)
                {
                    case "MemberCount":
                        this.MemberCount = XmlUtil.ReadValue(reader, this.MemberCount);
                        return true;
                    default:
                        return false;
                }
            }
        }

        protected override void CustomWriteXml(DTOSerializationContext context, XmlWriter writer)
        {
            base.CustomWriteXml(context, writer);
            // Written on every full write, after any base custom output, whether or not
            // MemberCount was ever assigned.
            XmlUtil.WriteValue(writer, this.TargetDTOVersion, "MemberCount", this.MemberCount);
        }
    }
}
