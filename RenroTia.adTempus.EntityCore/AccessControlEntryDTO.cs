/*
 * Data-transfer object for one access control entry. It links a secured object to a security
 * entity and holds the granted and denied rights as strings, along with inheritance options and a
 * system flag. RightsHelper converts the rights strings to and from integer lists on each call.
 * Reading and writing extend ADTObjectDTO: inherited elements are tried first, then this class's
 * names, then CustomReadXml. On write, only fields whose Set flag is on are emitted, followed by
 * CustomWriteXml.
 */
using System;
using RenroTia.adTempus.Shared;
using RenroTia.adTempus.Internal;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using System.Xml;
using System.Xml.Serialization;

namespace RenroTia.adTempus.EntityCore
{
	public class AccessControlEntryDTO : ADTObjectDTO, IXmlSerializable, IRightsHolder
    {
        private SecurityInheritanceOptions m_InheritanceOptions;
        public bool InheritanceOptionsSet = false;
        private bool m_IsSystem;
        public bool IsSystemSet = false;
        private string m_GrantedRightsString;
        public bool GrantedRightsStringSet = false;
        private string m_DeniedRightsString;
        public bool DeniedRightsStringSet = false;
        /// <summary>
        /// The object this entry applies to. It is serialized through the related-DTO helpers
        /// rather than as a plain value.
        /// </summary>
        private ADTObjectDTO m_SecuredObject;
        public bool SecuredObjectSet = false;
        private SecurityEntityDTO m_SecurityEntity;
        public bool SecurityEntitySet = false;
        public SecurityInheritanceOptions InheritanceOptions
        {
            get
            {
                return m_InheritanceOptions;
            }
            set
            {
                m_InheritanceOptions = value;
                InheritanceOptionsSet = true;
            }
        }
        public bool IsSystem
        {
            get
            {
                return m_IsSystem;
            }
            set
            {
                m_IsSystem = value;
                IsSystemSet = true;
            }
        }
        public string GrantedRightsString
        {
            get
            {
                return m_GrantedRightsString;
            }
            set
            {
                m_GrantedRightsString = value;
                GrantedRightsStringSet = true;
            }
        }
        public string DeniedRightsString
        {
            get
            {
                return m_DeniedRightsString;
            }
            set
            {
                m_DeniedRightsString = value;
                DeniedRightsStringSet = true;
            }
        }
        public AccessControlEntryDTO() { }
        /// <summary>
        /// The granted rights as a new list, read from GrantedRightsString.
        /// </summary>
        public IList<int> GetGrantedRights() { return RightsHelper.BuildCache(GrantedRightsString); }
        /// <summary>
        /// The denied rights as a new list, read from DeniedRightsString.
        /// </summary>
        public IList<int> GetDeniedRights() { return RightsHelper.BuildCache(DeniedRightsString); }
        /// <summary>
        /// Stores the granted rights in GrantedRightsString.
        /// </summary>
        public void SetGrantedRights(IList<int> rights) { GrantedRightsString = RightsHelper.RightsToString(rights); }
        /// <summary>
        /// Stores the denied rights in DeniedRightsString.
        /// </summary>
        public void SetDeniedRights(IList<int> rights) { DeniedRightsString = RightsHelper.RightsToString(rights); }
        /// <summary>
        /// Key name for this DTO class; CID gives the matching ClassID.
        /// </summary>
        public override string ClassKeyName
        {
            get { return "AccessControlEntry"; }
        }
        /// <summary>
        /// Excluded from XmlSerializer and data-contract serialization because the value is fixed
        /// per class and need not be stored.
        /// </summary>
        [XmlIgnore]
        [IgnoreDataMember]
        public override ClassID CID
        {
            get { return ClassID.AccessControlEntry; }
        }
        public ADTObjectDTO SecuredObject
        {
            get
            {
                return m_SecuredObject;
            }
            set
            {
                m_SecuredObject = value;
                SecuredObjectSet = true;
            }
        }
        public SecurityEntityDTO SecurityEntity
        {
            get
            {
                return m_SecurityEntity;
            }
            set
            {
                m_SecurityEntity = value;
                SecurityEntitySet = true;
            }
        }
        /// <summary>
        /// Base elements are tried first. The cases below assign backing fields directly and set
        /// each flag by hand, which has the same effect as the property setters.
        /// </summary>
        protected override bool TryReadXml(DTOSerializationContext context, System.Xml.XmlReader reader)
        {
            if (base.TryReadXml(context, reader)) return true;
            switch (reader.LocalName)
            {
                case "InheritanceOptions":
                    m_InheritanceOptions = XmlUtil.ReadValue(reader, InheritanceOptions);
                    InheritanceOptionsSet = true;
                    return true;
                case "IsSystem":
                    m_IsSystem = XmlUtil.ReadValue(reader, IsSystem);
                    IsSystemSet = true;
                    return true;
                case "GrantedRightsString":
                    m_GrantedRightsString = XmlUtil.ReadValue(reader, GrantedRightsString);
                    GrantedRightsStringSet = true;
                    return true;
                case "DeniedRightsString":
                    m_DeniedRightsString = XmlUtil.ReadValue(reader, DeniedRightsString);
                    DeniedRightsStringSet = true;
                    return true;
                case "SecuredObject":
                    // ReadRelatedDTO fills both the backing field and its Set flag through out
                    // parameters, bypassing the setter.
                    this.ReadRelatedDTO(context, reader, "SecuredObject", out m_SecuredObject, out SecuredObjectSet);
                    return true;
                case "SecurityEntity":
                    this.ReadRelatedDTO(context, reader, "SecurityEntity", out m_SecurityEntity, out SecurityEntitySet);
                    return true;
            }
            // Names that no class here recognises go to CustomReadXml, whose result becomes the
            // return value.
            return CustomReadXml(context, reader);
        }
        public override void WriteXml(DTOSerializationContext context, System.Xml.XmlWriter writer)
        {
            // This check repeats the one in ADTObjectDTO.WriteXml because this override must
            // return before reaching base.WriteXml for an object already written.
            if (context.WrittenObjects.Contains(this))
            {
                writer.WriteAttributeString("ref", UniqueID.ToString());
                return;
            }
            base.WriteXml(context, writer);
            // For a reference, output stops after the base part, which itself ends after the OID.
            if (IsReference) return;
            // Each field is written only if it was assigned, so a partly filled DTO leaves
            // unassigned fields out of the XML. SetGrantedRights and SetDeniedRights go through
            // the string setters, so their results are written.
            if (InheritanceOptionsSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "InheritanceOptions", InheritanceOptions);
            if (IsSystemSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "IsSystem", IsSystem);
            if (GrantedRightsStringSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "GrantedRightsString", GrantedRightsString);
            if (DeniedRightsStringSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "DeniedRightsString", DeniedRightsString);
            if (SecuredObjectSet) this.WriteRelatedDTO(context, writer, "SecuredObject", SecuredObject);
            if (SecurityEntitySet) this.WriteRelatedDTO(context, writer, "SecurityEntity", SecurityEntity);
            // Runs last, after every field above.
            CustomWriteXml(context, writer);
        }
    }
}
