/*
 * Data-transfer object for an alert notification rule. The rule is named and can be enabled; it
 * holds serialized selection rules, a severity, a subject, a message, a body format, a minimum
 * interval and a collection of notification recipients. Each property records in a public Set flag
 * whether it was assigned, and WriteXml emits only assigned fields after the ADTObjectDTO part.
 * TryReadXml lets ADTObjectDTO and DTOBase claim an element first, matches this class's element
 * names next, and hands the rest to CustomReadXml. The Recipients getter differs from the others:
 * it creates an empty collection on first access and marks it as set.
 */
using System;
using RenroTia.adTempus.Shared;
using System.Linq;
using System.Runtime.Serialization;
using System.Xml;
using System.Xml.Serialization;

namespace RenroTia.adTempus.EntityCore
{
	public class AlertNotificationRuleDTO : ADTObjectDTO, IXmlSerializable
    {
        /// <summary>
        /// Held as a single string; this class only stores and transfers it without interpreting
        /// it.
        /// </summary>
        private string m_SerializedSelectionRules;
        public bool SerializedSelectionRulesSet = false;
        private int m_NotificationSeverity;
        public bool NotificationSeveritySet = false;
        private string m_NotificationSubject;
        public bool NotificationSubjectSet = false;
        private string m_NotificationMessage;
        public bool NotificationMessageSet = false;
        private RenroTia.adTempus.Shared.TextType m_BodyFormat;
        public bool BodyFormatSet = false;
        private string m_Name;
        public bool NameSet = false;
        private bool m_Enabled;
        public bool EnabledSet = false;
        /// <summary>
        /// Stored as a plain int; this class checks neither its range nor its unit.
        /// </summary>
        private int m_MinimumInterval;
        public bool MinimumIntervalSet = false;
        private DTOCollection<NotificationRecipientDTO> m_Recipients;
        public bool RecipientsSet = false;
        public string SerializedSelectionRules
        {
            get
            {
                return m_SerializedSelectionRules;
            }
            set
            {
                m_SerializedSelectionRules = value;
                SerializedSelectionRulesSet = true;
            }
        }
        public int NotificationSeverity
        {
            get
            {
                return m_NotificationSeverity;
            }
            set
            {
                m_NotificationSeverity = value;
                NotificationSeveritySet = true;
            }
        }
        public string NotificationSubject
        {
            get
            {
                return m_NotificationSubject;
            }
            set
            {
                m_NotificationSubject = value;
                NotificationSubjectSet = true;
            }
        }
        public string NotificationMessage
        {
            get
            {
                return m_NotificationMessage;
            }
            set
            {
                m_NotificationMessage = value;
                NotificationMessageSet = true;
            }
        }
        public RenroTia.adTempus.Shared.TextType BodyFormat
        {
            get
            {
                return m_BodyFormat;
            }
            set
            {
                m_BodyFormat = value;
                BodyFormatSet = true;
            }
        }
        public string Name
        {
            get
            {
                return m_Name;
            }
            set
            {
                m_Name = value;
                NameSet = true;
            }
        }
        public bool Enabled
        {
            get
            {
                return m_Enabled;
            }
            set
            {
                m_Enabled = value;
                EnabledSet = true;
            }
        }
        public int MinimumInterval
        {
            get
            {
                return m_MinimumInterval;
            }
            set
            {
                m_MinimumInterval = value;
                MinimumIntervalSet = true;
            }
        }
        public AlertNotificationRuleDTO() { }
        public override string ClassKeyName
        {
            get { return "AlertNotificationRule"; }
        }
        [XmlIgnore]
        [IgnoreDataMember]
        public override ClassID CID
        {
            get { return ClassID.AlertNotificationRule; }
        }
        /// <summary>
        /// Reading this property never yields null. The first read of a null field creates an empty
        /// DTOCollection and turns RecipientsSet on, so even a read made only to inspect recipients
        /// causes a Recipients element to be written later.
        /// </summary>
        public DTOCollection<NotificationRecipientDTO> Recipients
        {
            get
            {
                if (m_Recipients == null)
                {
                    m_Recipients = new DTOCollection<NotificationRecipientDTO>();
                    RecipientsSet = true;
                }
                return m_Recipients;
            }
            // Assigning null also sets RecipientsSet; the next read, including the one in
            // WriteXml, then swaps in an empty collection.
            set
            {
                m_Recipients = value;
                RecipientsSet = true;
            }
        }
        /// <summary>
        /// Returns true once any level handles the element, with the base classes tried before this
        /// class's names.
        /// </summary>
        protected override bool TryReadXml(DTOSerializationContext context, System.Xml.XmlReader reader)
        {
            if (base.TryReadXml(context, reader)) return true;
            switch (reader.LocalName)
            {
                // Each case stores into the backing field and sets the flag by hand, which gives
                // the same result as the property setter.
                case "SerializedSelectionRules":
                    m_SerializedSelectionRules = XmlUtil.ReadValue(reader, SerializedSelectionRules);
                    SerializedSelectionRulesSet = true;
                    return true;
                case "NotificationSeverity":
                    m_NotificationSeverity = XmlUtil.ReadValue(reader, NotificationSeverity);
                    NotificationSeveritySet = true;
                    return true;
                case "NotificationSubject":
                    m_NotificationSubject = XmlUtil.ReadValue(reader, NotificationSubject);
                    NotificationSubjectSet = true;
                    return true;
                case "NotificationMessage":
                    m_NotificationMessage = XmlUtil.ReadValue(reader, NotificationMessage);
                    NotificationMessageSet = true;
                    return true;
                case "BodyFormat":
                    m_BodyFormat = XmlUtil.ReadValue(reader, BodyFormat);
                    BodyFormatSet = true;
                    return true;
                case "Name":
                    m_Name = XmlUtil.ReadValue(reader, Name);
                    NameSet = true;
                    return true;
                case "Enabled":
                    m_Enabled = XmlUtil.ReadValue(reader, Enabled);
                    EnabledSet = true;
                    return true;
                case "MinimumInterval":
                    m_MinimumInterval = XmlUtil.ReadValue(reader, MinimumInterval);
                    MinimumIntervalSet = true;
                    return true;
                case "Recipients":
                    // The collection helper fills m_Recipients and RecipientsSet through out
                    // parameters, so the lazy getter is not involved while reading.
                    this.ReadRelatedCollection(context, reader, "Recipients", out m_Recipients, out RecipientsSet);
                    return true;
            }
            // Unmatched names fall through to CustomReadXml.
            return CustomReadXml(context, reader);
        }
        public override void WriteXml(DTOSerializationContext context, System.Xml.XmlWriter writer)
        {
            // An object already listed in context.WrittenObjects is written only as a ref
            // attribute holding its UniqueID.
            if (context.WrittenObjects.Contains(this))
            {
                writer.WriteAttributeString("ref", UniqueID.ToString());
                return;
            }
            base.WriteXml(context, writer);
            // For IsReference, output ends here with what the base classes wrote.
            if (IsReference) return;
            // Fields follow in a fixed order, and each appears only if its flag is on. For
            // example, a rule where only Name and Enabled were assigned writes just those two
            // elements here.
            if (SerializedSelectionRulesSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "SerializedSelectionRules", SerializedSelectionRules);
            if (NotificationSeveritySet) XmlUtil.WriteValue(writer, TargetDTOVersion, "NotificationSeverity", NotificationSeverity);
            if (NotificationSubjectSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "NotificationSubject", NotificationSubject);
            if (NotificationMessageSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "NotificationMessage", NotificationMessage);
            if (BodyFormatSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "BodyFormat", BodyFormat);
            if (NameSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "Name", Name);
            if (EnabledSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "Enabled", Enabled);
            if (MinimumIntervalSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "MinimumInterval", MinimumInterval);
            // Read through the property, so a flag set by assigning null produces an empty
            // collection at this point.
            if (RecipientsSet) this.WriteRelatedCollection(context, writer, "Recipients", Recipients);
            // The extension hook runs after all the fields above.
            CustomWriteXml(context, writer);
        }
    }
}
