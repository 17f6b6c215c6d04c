/*
 * Abstract base for DTOs that carry an identity (a Guid OID plus the subclass's ClassID), security
 * data, timestamps and a description, and that read and write themselves as XML. Most properties
 * pair a private backing field with a public ...Set flag that the setter turns on, so code can
 * tell an assigned value from a default. TryReadXml gives DTOBase the first chance at each
 * element, then matches the element's local name against this class's fields; subclass overrides
 * call it before trying their own names. WriteXml writes a back-reference for an object already in
 * the context's WrittenObjects. Otherwise it writes the base output and the OID, then the
 * remaining fields unless IsReference.
 */
using System;
using System.Linq;
using System.Xml;

namespace RenroTia.adTempus.EntityCore
{
    public abstract class ADTObjectDTO : DTOBase
    {
        /// <summary>
        /// Given a fresh Guid by the constructor and replaced when an "OID" element is read.
        /// </summary>
        public Guid OID;
        public int[] EffectivePermissions;
        private DateTime m_LastModified;
        public bool LastModifiedSet = false;
        private string m_SerializedCustomProperties;
        public bool SerializedCustomPropertiesSet = false;
        /// <summary>
        /// Has no Set flag or setter logic, unlike AccessControlEntries; it is read and written
        /// like the other plain fields.
        /// </summary>
        public DTOCollection<AccessControlEntryDTO> InheritedPermissions;

        private DTOCollection<AccessControlEntryDTO> m_AccessControlEntries;
        /// <summary>
        /// Turned on by the AccessControlEntries setter, including when TryReadXml assigns the
        /// collection.
        /// </summary>
        public bool AccessControlEntriesSet;
        public bool IsDependent;
        private bool m_FromController;
        public bool FromControllerSet;
        /// <summary>
        /// Each subclass returns its own fixed ClassID; GetOID pairs it with OID.
        /// </summary>
        public abstract Shared.ClassID CID { get; }
        /// <summary>
        /// As with the other properties here, assigning through the setter marks the matching Set
        /// flag, even when the value equals the default.
        /// </summary>
        public DateTime LastModified
        {
            get
            {
                return m_LastModified;
            }
            set
            {
                m_LastModified = value;
                LastModifiedSet = true;
            }
        }
        public string SerializedCustomProperties
        {
            get
            {
                return m_SerializedCustomProperties;
            }
            set
            {
                m_SerializedCustomProperties = value;
                SerializedCustomPropertiesSet = true;
            }
        }
        public DTOCollection<AccessControlEntryDTO> AccessControlEntries
        {
            get
            {
                return m_AccessControlEntries;
            }
            set
            {
                m_AccessControlEntries = value;
                AccessControlEntriesSet = true;
            }
        }
        public bool FromController
        {
            get
            {
                return m_FromController;
            }
            set
            {
                m_FromController = value;
                FromControllerSet = true;
            }
        }
        
        /// <summary>
        /// Every new instance starts with its own OID, so two DTOs built without reading XML never
        /// share an identity.
        /// </summary>
        public ADTObjectDTO()
        {
            OID = Guid.NewGuid();
        }

        /// <summary>
        /// This routine is a shortcut for getting the OID.
        /// </summary>
        public Shared.OID GetOID()
        {
            // For an AccessControlEntryDTO, for example, this gives ClassID.AccessControlEntry
            // together with that instance's Guid.
            return new Shared.OID(CID, OID);
        }

        private bool m_InheritSecurity;
        public bool InheritSecuritySet = false;
        private DateTime m_CreationTimestamp;
        public bool CreationTimestampSet = false;
        private string m_Description;
        public bool DescriptionSet = false;
        private Shared.TextType m_DescriptionTextType;
        public bool DescriptionTextTypeSet = false;
        public bool InheritSecurity
        {
            get
            {
                return m_InheritSecurity;
            }
            set
            {
                m_InheritSecurity = value;
                InheritSecuritySet = true;
            }
        }
        public DateTime CreationTimestamp
        {
            get
            {
                return m_CreationTimestamp;
            }
            set
            {
                m_CreationTimestamp = value;
                CreationTimestampSet = true;
            }
        }
        public string Description
        {
            get
            {
                return m_Description;
            }
            set
            {
                m_Description = value;
                DescriptionSet = true;
            }
        }
        public Shared.TextType DescriptionTextType
        {
            get
            {
                return m_DescriptionTextType;
            }
            set
            {
                m_DescriptionTextType = value;
                DescriptionTextTypeSet = true;
            }
        }
        /// <summary>
        /// Returns true when the current element was consumed. DTOBase gets the first look, then
        /// the local name is matched here; false tells the caller, usually a subclass override, to
        /// try its own names.
        /// </summary>
        protected override bool TryReadXml(DTOSerializationContext context, System.Xml.XmlReader reader)
        {
            if (base.TryReadXml(context, reader)) return true;
            switch (reader.LocalName)
            {
                case "OID":
                    // Overwrites the Guid that the constructor generated.
                    OID = Shared.XmlUtil.ReadValue(reader, OID);
                    return true;
                case "InheritSecurity":
                    // These assignments go through the property setters, so each matched element
                    // also turns on the matching Set flag.
                    InheritSecurity = Shared.XmlUtil.ReadValue(reader, InheritSecurity);
                    return true;
                // Both names map to FromController, so XML that uses the FromMaster name for
                // targets below version 500 reads back into the same property.
                case "FromController":
                case "FromMaster":
                    FromController = Shared.XmlUtil.ReadValue(reader, FromController);
                    return true;
                case "LastModified":
                    LastModified = Shared.XmlUtil.ReadValue(reader, LastModified);
                    return true;
                case "EffectivePermissions":
                    EffectivePermissions = Shared.XmlUtil.ReadValue(reader, EffectivePermissions);
                    return true;
                case "CreationTimestamp":
                    CreationTimestamp = Shared.XmlUtil.ReadValue(reader, CreationTimestamp);
                    return true;
                case "Description":
                    Description = Shared.XmlUtil.ReadValue(reader, Description);
                    return true;
                case "DescriptionTextType":
                    DescriptionTextType = Shared.XmlUtil.ReadValue(reader, DescriptionTextType);
                    return true;
                case "IsDependent":
                    IsDependent = Shared.XmlUtil.ReadValue(reader, IsDependent);
                    return true;
                case "InheritedPermissions":
                    // Both permission collections are read as collections of AccessControlEntryDTO
                    // through the shared related-collection helper.
                    InheritedPermissions = this.ReadRelatedCollection<AccessControlEntryDTO>(context, reader);
                    return true;
                case "AccessControlEntries":
                    AccessControlEntries = this.ReadRelatedCollection<AccessControlEntryDTO>(context, reader);
                    return true;
                case "SerializedCustomProperties":
                    SerializedCustomProperties = Shared.XmlUtil.ReadValue(reader, SerializedCustomProperties); SerializedCustomPropertiesSet = true;
                    return true;
            }
            // An unrecognised name is left for the caller to handle.
            return false;
        }

        public override void WriteXml(DTOSerializationContext context, System.Xml.XmlWriter writer)
        {
            // The back-reference check comes first, so an object already in WrittenObjects is
            // emitted only as a ref attribute with its UniqueID and is not written twice.
            if (context.WrittenObjects.Contains(this))
            {
                writer.WriteAttributeString("ref", UniqueID.ToString());
                return;
            }
            base.WriteXml(context, writer);
            // The OID is written before the IsReference check, so a reference-only DTO still
            // carries its identity and nothing else from this class.
            Shared.XmlUtil.WriteValue(writer, TargetDTOVersion, "OID", OID);
            if (IsReference) return;
            // Apart from FromController and SerializedCustomProperties, these fields are written
            // whether or not their Set flags are on.
            Shared.XmlUtil.WriteValue(writer, TargetDTOVersion, "LastModified", LastModified);
            // Written only when assigned, and the element name depends on the target version:
            // TargetDTOVersion 499 gives FromMaster and 500 gives FromController. The else binds
            // to the inner if, so nothing is written when FromControllerSet is false.
            if (FromControllerSet) if (TargetDTOVersion < 500) Shared.XmlUtil.WriteValue(writer, TargetDTOVersion, "FromMaster", FromController);
                else Shared.XmlUtil.WriteValue(writer, TargetDTOVersion, "FromController", FromController);
            Shared.XmlUtil.WriteValue(writer, TargetDTOVersion, "CreationTimestamp", CreationTimestamp);
            Shared.XmlUtil.WriteValue(writer, TargetDTOVersion, "IsDependent", IsDependent);
            Shared.XmlUtil.WriteValue(writer, TargetDTOVersion, "InheritSecurity", InheritSecurity);
            Shared.XmlUtil.WriteValue(writer, TargetDTOVersion, "EffectivePermissions", EffectivePermissions);
            this.WriteRelatedCollection(context, writer, "AccessControlEntries", AccessControlEntries);
            this.WriteRelatedCollection(context, writer, "InheritedPermissions", InheritedPermissions);
            // Delegated to a virtual method so a subclass can replace how the description pair is
            // written.
            WriteDescription(context, writer);
            if (SerializedCustomPropertiesSet) Shared.XmlUtil.WriteValue(writer, TargetDTOVersion, "SerializedCustomProperties", SerializedCustomProperties);
        }

        /// <summary>
        /// By default, Description and DescriptionTextType are written unconditionally, after the
        /// two access control collections.
        /// </summary>
        protected virtual void WriteDescription(DTOSerializationContext context, System.Xml.XmlWriter writer)
        {
            Shared.XmlUtil.WriteValue(writer, TargetDTOVersion, "Description", Description);
            Shared.XmlUtil.WriteValue(writer, TargetDTOVersion, "DescriptionTextType", DescriptionTextType);
        }

    }

}
