/*
 * Data-transfer object describing a captured file: its original name and path, date, size and
 * capture type, and its link to an execution history item and step. The link is kept twice, once
 * as nullable Guid OIDs and once as related DTO objects, each with its own Set flag, and the two
 * forms are read and written independently. Reading and writing follow the same layering as the
 * other ADTObjectDTO subclasses: base classes first, then this class's elements, then the
 * CustomReadXml and CustomWriteXml hooks.
 */
using System;
using RenroTia.adTempus.Shared;
using System.Linq;
using System.Runtime.Serialization;
using System.Xml;
using System.Xml.Serialization;

namespace RenroTia.adTempus.EntityCore
{
	public class CapturedFileDTO : ADTObjectDTO, IXmlSerializable
    {
        private string m_OriginalFileName;
        public bool OriginalFileNameSet = false;
        private string m_OriginalPath;
        public bool OriginalPathSet = false;
        /// <summary>
        /// Nullable, so null is a valid assigned value; FileDateSet tells an explicit null apart
        /// from a value that was never assigned.
        /// </summary>
        private Nullable<System.DateTime> m_FileDate;
        public bool FileDateSet = false;
        /// <summary>
        /// The OID fields and the ExecutionHistoryItem and ExecutionHistoryStep objects are kept
        /// apart, and setting one neither updates nor checks the other.
        /// </summary>
        private Nullable<System.Guid> m_ExecutionHistoryItemOID;
        public bool ExecutionHistoryItemOIDSet = false;
        private Nullable<System.Guid> m_ExecutionHistoryStepOID;
        public bool ExecutionHistoryStepOIDSet = false;
        /// <summary>
        /// A long, so sizes beyond the int range fit.
        /// </summary>
        private long m_FileSize;
        public bool FileSizeSet = false;
        /// <summary>
        /// Kept as free text; this class applies no set of allowed values.
        /// </summary>
        private string m_CaptureType;
        public bool CaptureTypeSet = false;
        private ExecutionHistoryItemDTO m_ExecutionHistoryItem;
        public bool ExecutionHistoryItemSet = false;
        private ExecutionHistoryStepDTO m_ExecutionHistoryStep;
        public bool ExecutionHistoryStepSet = false;
        public string OriginalFileName
        {
            get
            {
                return m_OriginalFileName;
            }
            set
            {
                m_OriginalFileName = value;
                OriginalFileNameSet = true;
            }
        }
        public string OriginalPath
        {
            get
            {
                return m_OriginalPath;
            }
            set
            {
                m_OriginalPath = value;
                OriginalPathSet = true;
            }
        }
        public Nullable<System.DateTime> FileDate
        {
            get
            {
                return m_FileDate;
            }
            set
            {
                m_FileDate = value;
                FileDateSet = true;
            }
        }
        public Nullable<System.Guid> ExecutionHistoryItemOID
        {
            get
            {
                return m_ExecutionHistoryItemOID;
            }
            set
            {
                m_ExecutionHistoryItemOID = value;
                ExecutionHistoryItemOIDSet = true;
            }
        }
        public Nullable<System.Guid> ExecutionHistoryStepOID
        {
            get
            {
                return m_ExecutionHistoryStepOID;
            }
            set
            {
                m_ExecutionHistoryStepOID = value;
                ExecutionHistoryStepOIDSet = true;
            }
        }
        public long FileSize
        {
            get
            {
                return m_FileSize;
            }
            set
            {
                m_FileSize = value;
                FileSizeSet = true;
            }
        }
        public string CaptureType
        {
            get
            {
                return m_CaptureType;
            }
            set
            {
                m_CaptureType = value;
                CaptureTypeSet = true;
            }
        }
        /// <summary>
        /// Leaves every Set flag false; only the OID from the ADTObjectDTO constructor is filled
        /// in.
        /// </summary>
        public CapturedFileDTO() { }
        public override string ClassKeyName
        {
            get { return "CapturedFile"; }
        }
        [XmlIgnore]
        [IgnoreDataMember]
        public override ClassID CID
        {
            get { return ClassID.CapturedFile; }
        }
        /// <summary>
        /// Assigning this object marks ExecutionHistoryItemSet only; ExecutionHistoryItemOID keeps
        /// its own value and flag.
        /// </summary>
        public ExecutionHistoryItemDTO ExecutionHistoryItem
        {
            get
            {
                return m_ExecutionHistoryItem;
            }
            set
            {
                m_ExecutionHistoryItem = value;
                ExecutionHistoryItemSet = true;
            }
        }
        public ExecutionHistoryStepDTO ExecutionHistoryStep
        {
            get
            {
                return m_ExecutionHistoryStep;
            }
            set
            {
                m_ExecutionHistoryStep = value;
                ExecutionHistoryStepSet = true;
            }
        }
        protected override bool TryReadXml(DTOSerializationContext context, System.Xml.XmlReader reader)
        {
            // ADTObjectDTO and DTOBase are tried first, so shared elements such as OID and
            // Description are consumed before this class looks at the name.
            if (base.TryReadXml(context, reader)) return true;
            switch (reader.LocalName)
            {
                case "OriginalFileName":
                    m_OriginalFileName = XmlUtil.ReadValue(reader, OriginalFileName);
                    OriginalFileNameSet = true;
                    return true;
                case "OriginalPath":
                    m_OriginalPath = XmlUtil.ReadValue(reader, OriginalPath);
                    OriginalPathSet = true;
                    return true;
                case "FileDate":
                    // The Set flag is turned on here even when the element yields null, so a null
                    // read back is written out again.
                    m_FileDate = XmlUtil.ReadValue(reader, FileDate);
                    FileDateSet = true;
                    return true;
                case "ExecutionHistoryItemOID":
                    m_ExecutionHistoryItemOID = XmlUtil.ReadValue(reader, ExecutionHistoryItemOID);
                    ExecutionHistoryItemOIDSet = true;
                    return true;
                case "ExecutionHistoryStepOID":
                    m_ExecutionHistoryStepOID = XmlUtil.ReadValue(reader, ExecutionHistoryStepOID);
                    ExecutionHistoryStepOIDSet = true;
                    return true;
                case "FileSize":
                    m_FileSize = XmlUtil.ReadValue(reader, FileSize);
                    FileSizeSet = true;
                    return true;
                case "CaptureType":
                    m_CaptureType = XmlUtil.ReadValue(reader, CaptureType);
                    CaptureTypeSet = true;
                    return true;
                case "ExecutionHistoryItem":
                    // Related objects are filled through out parameters of ReadRelatedDTO, which
                    // sets the backing field and its flag without going through the property
                    // setter.
                    this.ReadRelatedDTO(context, reader, "ExecutionHistoryItem", out m_ExecutionHistoryItem, out ExecutionHistoryItemSet);
                    return true;
                case "ExecutionHistoryStep":
                    this.ReadRelatedDTO(context, reader, "ExecutionHistoryStep", out m_ExecutionHistoryStep, out ExecutionHistoryStepSet);
                    return true;
            }
            // Anything not matched goes to CustomReadXml, and its answer is returned.
            return CustomReadXml(context, reader);
        }
        public override void WriteXml(DTOSerializationContext context, System.Xml.XmlWriter writer)
        {
            // A DTO already in context.WrittenObjects is written only as a ref attribute with its
            // UniqueID, so a shared object appears in full only once.
            if (context.WrittenObjects.Contains(this))
            {
                writer.WriteAttributeString("ref", UniqueID.ToString());
                return;
            }
            base.WriteXml(context, writer);
            // For a reference, nothing beyond the base part is written.
            if (IsReference) return;
            // Only assigned fields are written, in declaration order with the related DTOs last;
            // an unassigned FileSize is left out rather than written as 0.
            if (OriginalFileNameSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "OriginalFileName", OriginalFileName);
            if (OriginalPathSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "OriginalPath", OriginalPath);
            if (FileDateSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "FileDate", FileDate);
            if (ExecutionHistoryItemOIDSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "ExecutionHistoryItemOID", ExecutionHistoryItemOID);
            if (ExecutionHistoryStepOIDSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "ExecutionHistoryStepOID", ExecutionHistoryStepOID);
            if (FileSizeSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "FileSize", FileSize);
            if (CaptureTypeSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "CaptureType", CaptureType);
            // The context is passed to WriteRelatedDTO along with the related object.
            if (ExecutionHistoryItemSet) this.WriteRelatedDTO(context, writer, "ExecutionHistoryItem", ExecutionHistoryItem);
            if (ExecutionHistoryStepSet) this.WriteRelatedDTO(context, writer, "ExecutionHistoryStep", ExecutionHistoryStep);
            // The extension hook is called last.
            CustomWriteXml(context, writer);
        }
    }
}
