/*
 * Carries class-level change-audit, snapshot and retention settings as a partly filled record that
 * can be written to and read from XML. Every value has a private backing field and a public ...Set
 * flag. Both the property setter and TryReadXml raise that flag, and WriteXml emits an element
 * only for flagged values, so an unassigned value is left out rather than written as its default.
 * Reading tries the base reader first and hands names this class does not know to CustomReadXml.
 * Writing emits the base content, then these elements, then CustomWriteXml output.
 */
using System;
using System.Xml;

using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
    public class ClassOptionDTO : DTOBase
    {
        /// <summary>
        /// Each private field below is paired with a public flag that records whether the value was
        /// ever assigned. The flags are plain fields, so callers can also set or clear them
        /// directly, which changes what WriteXml emits without touching the stored value.
        /// </summary>
        private ClassID m_ClassID;
        public bool ClassIDSet;
        /// <summary>
        /// Four change-log rules share the ChangeAuditSetting type, as do the two snapshot rules
        /// further down; each one is flagged on its own.
        /// </summary>
        private ChangeAuditSetting m_ChangeLogRuleAdd;
        public bool ChangeLogRuleAddSet;
        private ChangeAuditSetting m_ChangeLogRuleModify;
        public bool ChangeLogRuleModifySet;
        private ChangeAuditSetting m_ChangeLogRuleDelete;
        public bool ChangeLogRuleDeleteSet;
        private ChangeAuditSetting m_ChangeLogRuleEnableDisable;
        public bool ChangeLogRuleEnableDisableSet;
        /// <summary>
        /// This is the only reference-typed setting here. Assigning null still raises its flag, so
        /// null is then passed to XmlUtil.WriteValue rather than skipped.
        /// </summary>
        private string m_ChangeLogRuleAdditional;
        public bool ChangeLogRuleAdditionalSet;
        /// <summary>
        /// A bool defaults to false, so without its flag a stored false could not be told apart
        /// from a value that was never given.
        /// </summary>
        private bool m_ChangeLogRequireComments;
        public bool ChangeLogRequireCommentsSet;
        private ChangeAuditSetting m_SnapshotRuleModify;
        public bool SnapshotRuleModifySet;
        private Guid m_ServerSettingsOID;
        public bool ServerSettingsOIDSet;
        private ChangeAuditSetting m_SnapshotRuleDelete;
        public bool SnapshotRuleDeleteSet;
        private HistoryRetentionOptions m_SnapshotRetentionOptions;
        public bool SnapshotRetentionOptionsSet;
        /// <summary>
        /// These are plain ints with no range check in either the setter or the reader; zero and
        /// negative values are stored and, once flagged, written exactly as given.
        /// </summary>
        private int m_SnapshotRetentionPeriod;
        public bool SnapshotRetentionPeriodSet;
        private int m_AuditRetentionDays;
        public bool AuditRetentionDaysSet;
        private int m_DeletionRetentionDays;
        public bool DeletionRetentionDaysSet;

        /// <summary>
        /// Every property below follows this shape: store the value, then raise the matching flag.
        /// The getter returns the field whether or not the flag is set, so an unset ClassID reads
        /// as its type's default.
        /// </summary>
        public ClassID ClassID
        {
            get { return m_ClassID; }
            set { m_ClassID = value; ClassIDSet = true; }
        }

        public ChangeAuditSetting ChangeLogRuleAdd
        {
            get { return m_ChangeLogRuleAdd; }
            set { m_ChangeLogRuleAdd = value; ChangeLogRuleAddSet = true; }
        }

        public ChangeAuditSetting ChangeLogRuleModify
        {
            get { return m_ChangeLogRuleModify; }
            set { m_ChangeLogRuleModify = value; ChangeLogRuleModifySet = true; }
        }

        public ChangeAuditSetting ChangeLogRuleDelete
        {
            get { return m_ChangeLogRuleDelete; }
            set { m_ChangeLogRuleDelete = value; ChangeLogRuleDeleteSet = true; }
        }

        public ChangeAuditSetting ChangeLogRuleEnableDisable
        {
            get { return m_ChangeLogRuleEnableDisable; }
            set { m_ChangeLogRuleEnableDisable = value; ChangeLogRuleEnableDisableSet = true; }
        }

        public string ChangeLogRuleAdditional
        {
            get { return m_ChangeLogRuleAdditional; }
            set { m_ChangeLogRuleAdditional = value; ChangeLogRuleAdditionalSet = true; }
        }

        public bool ChangeLogRequireComments
        {
            get { return m_ChangeLogRequireComments; }
            set { m_ChangeLogRequireComments = value; ChangeLogRequireCommentsSet = true; }
        }

        public ChangeAuditSetting SnapshotRuleModify
        {
            get { return m_SnapshotRuleModify; }
            set { m_SnapshotRuleModify = value; SnapshotRuleModifySet = true; }
        }

        public Guid ServerSettingsOID
        {
            get { return m_ServerSettingsOID; }
            set { m_ServerSettingsOID = value; ServerSettingsOIDSet = true; }
        }

        public ChangeAuditSetting SnapshotRuleDelete
        {
            get { return m_SnapshotRuleDelete; }
            set { m_SnapshotRuleDelete = value; SnapshotRuleDeleteSet = true; }
        }

        public HistoryRetentionOptions SnapshotRetentionOptions
        {
            get { return m_SnapshotRetentionOptions; }
            set { m_SnapshotRetentionOptions = value; SnapshotRetentionOptionsSet = true; }
        }

        public int SnapshotRetentionPeriod
        {
            get { return m_SnapshotRetentionPeriod; }
            set { m_SnapshotRetentionPeriod = value; SnapshotRetentionPeriodSet = true; }
        }

        public int AuditRetentionDays
        {
            get { return m_AuditRetentionDays; }
            set { m_AuditRetentionDays = value; AuditRetentionDaysSet = true; }
        }

        public int DeletionRetentionDays
        { 
            get { return m_DeletionRetentionDays; }
            set { m_DeletionRetentionDays = value; DeletionRetentionDaysSet = true; }
        }

        /// <summary>
        /// Constant key for this DTO type. It has no backing field or flag and is not among the
        /// elements WriteXml emits below.
        /// </summary>
        public override string ClassKeyName
        {
            get { return "ClassOption"; }
        }

        /// <summary>
        /// Called once per element while reading; the return value says whether the element was
        /// consumed. The base reader gets the first chance, so an element name it handles never
        /// reaches this switch.
        /// </summary>
        protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
        {
            if (base.TryReadXml(context, reader))
                return true;
            // Matching is by local name only, so element order in the input does not matter. A
            // name that appears twice is simply read again, and the later value stays in the
            // field.
            switch (reader.LocalName)
            {
                case "ClassID":
                    // Assigns the field directly and raises the flag by hand, which has the same
                    // effect as the property setter. Each case below follows this shape; a case
                    // that skipped the flag would read the value but drop it on the next write.
                    m_ClassID = XmlUtil.ReadValue<ClassID>(reader, this.ClassID);
                    ClassIDSet = true;
                    return true;
                case "ChangeLogRuleAdd":
                    m_ChangeLogRuleAdd = XmlUtil.ReadValue<ChangeAuditSetting>(reader, this.ChangeLogRuleAdd);
                    ChangeLogRuleAddSet = true;
                    return true;
                case "ChangeLogRuleModify":
                    m_ChangeLogRuleModify = XmlUtil.ReadValue<ChangeAuditSetting>(reader, this.ChangeLogRuleModify);
                    ChangeLogRuleModifySet = true;
                    return true;
                case "ChangeLogRuleDelete":
                    m_ChangeLogRuleDelete = XmlUtil.ReadValue<ChangeAuditSetting>(reader, this.ChangeLogRuleDelete);
                    ChangeLogRuleDeleteSet = true;
                    return true;
                case "ChangeLogRuleEnableDisable":
                    m_ChangeLogRuleEnableDisable = XmlUtil.ReadValue<ChangeAuditSetting>(reader, this.ChangeLogRuleEnableDisable);
                    ChangeLogRuleEnableDisableSet = true;
                    return true;
                case "ChangeLogRuleAdditional":
                    m_ChangeLogRuleAdditional = XmlUtil.ReadValue(reader, this.ChangeLogRuleAdditional);
                    ChangeLogRuleAdditionalSet = true;
                    return true;
                case "ChangeLogRequireComments":
                    m_ChangeLogRequireComments = XmlUtil.ReadValue(reader, this.ChangeLogRequireComments);
                    ChangeLogRequireCommentsSet = true;
                    return true;
                case "SnapshotRuleModify":
                    m_SnapshotRuleModify = XmlUtil.ReadValue<ChangeAuditSetting>(reader, this.SnapshotRuleModify);
                    SnapshotRuleModifySet = true;
                    return true;
                case "ServerSettingsOID":
                    m_ServerSettingsOID = XmlUtil.ReadValue(reader, this.ServerSettingsOID);
                    ServerSettingsOIDSet = true;
                    return true;
                case "SnapshotRuleDelete":
                    m_SnapshotRuleDelete = XmlUtil.ReadValue<ChangeAuditSetting>(reader, this.SnapshotRuleDelete);
                    SnapshotRuleDeleteSet = true;
                    return true;
                case "SnapshotRetentionOptions":
                    m_SnapshotRetentionOptions = XmlUtil.ReadValue<HistoryRetentionOptions>(reader, this.SnapshotRetentionOptions);
                    SnapshotRetentionOptionsSet = true;
                    return true;
                case "SnapshotRetentionPeriod":
                    m_SnapshotRetentionPeriod = XmlUtil.ReadValue(reader, this.SnapshotRetentionPeriod);
                    SnapshotRetentionPeriodSet = true;
                    return true;
                case "AuditRetentionDays":
                    m_AuditRetentionDays = XmlUtil.ReadValue(reader, this.AuditRetentionDays);
                    AuditRetentionDaysSet = true;
                    return true;
                case "DeletionRetentionDays":
                    m_DeletionRetentionDays = XmlUtil.ReadValue(reader, this.DeletionRetentionDays);
                    DeletionRetentionDaysSet = true;
                    return true;
                // Names not listed above go to CustomReadXml, and its result becomes this method's
                // result.
                default:
                    return CustomReadXml(context, reader);
            }
        }

        /// <summary>
        /// The ref attribute may be written before any element content, so the caller must already
        /// have started the element for this object. The order of the steps below matters.
        /// </summary>
        public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
        {
            // An instance already in context.WrittenObjects is emitted only as a ref attribute
            // carrying its UniqueID. This keeps a second occurrence of the same instance in one
            // output from being written in full again.
            if (context.WrittenObjects.Contains(this))
            {
                writer.WriteAttributeString("ref", UniqueID.ToString());
                return;
            }

            // Base content is written before the IsReference check, so a reference object still
            // gets whatever the base writer emits.
            base.WriteXml(context, writer);

            // When IsReference is true, none of this class's settings are written and
            // CustomWriteXml is not called.
            if (IsReference)
                return;
            // Each element is written only when its flag is set. Example: on a new instance where
            // only AuditRetentionDays = 0 was assigned, this block emits AuditRetentionDays with 0
            // and skips the other 13 settings. Without the flag checks, all 14 would be written
            // with default values.
            if (ClassIDSet)
                XmlUtil.WriteValue<ClassID>(writer, TargetDTOVersion, "ClassID", ClassID);
            if (ChangeLogRuleAddSet)
                XmlUtil.WriteValue<ChangeAuditSetting>(writer, TargetDTOVersion, "ChangeLogRuleAdd", ChangeLogRuleAdd);
            if (ChangeLogRuleModifySet)
                XmlUtil.WriteValue<ChangeAuditSetting>(writer, TargetDTOVersion, "ChangeLogRuleModify", ChangeLogRuleModify);
            if (ChangeLogRuleDeleteSet)
                XmlUtil.WriteValue<ChangeAuditSetting>(writer, TargetDTOVersion, "ChangeLogRuleDelete", ChangeLogRuleDelete);
            if (ChangeLogRuleEnableDisableSet)
                XmlUtil.WriteValue<ChangeAuditSetting>(writer, TargetDTOVersion, "ChangeLogRuleEnableDisable", ChangeLogRuleEnableDisable);
            if (ChangeLogRuleAdditionalSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, "ChangeLogRuleAdditional", ChangeLogRuleAdditional);
            if (ChangeLogRequireCommentsSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, "ChangeLogRequireComments", ChangeLogRequireComments);
            if (SnapshotRuleModifySet)
                XmlUtil.WriteValue<ChangeAuditSetting>(writer, TargetDTOVersion, "SnapshotRuleModify", SnapshotRuleModify);
            if (ServerSettingsOIDSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, "ServerSettingsOID", ServerSettingsOID);
            if (SnapshotRuleDeleteSet)
                XmlUtil.WriteValue<ChangeAuditSetting>(writer, TargetDTOVersion, "SnapshotRuleDelete", SnapshotRuleDelete);
            if (SnapshotRetentionOptionsSet)
                XmlUtil.WriteValue<HistoryRetentionOptions>(writer, TargetDTOVersion, "SnapshotRetentionOptions", SnapshotRetentionOptions);
            if (SnapshotRetentionPeriodSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, "SnapshotRetentionPeriod", SnapshotRetentionPeriod);
            if (AuditRetentionDaysSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, "AuditRetentionDays", AuditRetentionDays);
            if (DeletionRetentionDaysSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, "DeletionRetentionDays", DeletionRetentionDays);
            
            // The extension hook runs last, after every flagged setting, so anything it adds
            // follows them in the output.
            CustomWriteXml(context, writer);
        }
    }
}
