/*
 * Holds the fields of a change record about an object (change type, timestamp, comments, snapshot
 * details, user name) and moves them to and from XML. Each stored value has a private field and a
 * public Set flag, raised by its setter and by TryReadXml. WriteXml writes only flagged values, so
 * unassigned ones are omitted. The timestamp is stored and serialized as two parts, a DateTime and
 * an offset in minutes. The Timestamp property, itself kept out of serialization, recombines them.
 * Reading lets the base class claim an element first and passes unknown names to CustomReadXml.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using RenroTia.adTempus.Shared;

#pragma warning disable 108


namespace RenroTia.adTempus.EntityCore
{
    public partial class ObjectChangeLogDTO : DTOBase, System.Xml.Serialization.IXmlSerializable
    
    {
        #region Private Fields

        /// <summary>
        /// Nullable, so a record may carry no object identifier. An assigned or read null still
        /// raises ObjectOIDSet and is passed to the writer.
        /// </summary>
        private Guid? m_ObjectOID;

        /// <summary>
        /// Public flag: clearing it keeps the field's value but drops ObjectOID from the next
        /// write.
        /// </summary>
        public Boolean ObjectOIDSet = false ;

        
        
        private Guid m_RecordID;

        public Boolean RecordIDSet = false ;

        
        
        /// <summary>
        /// When set through Timestamp, this holds what DateTimeHandling.ToUTCDateTime returns. It
        /// is paired with m_TimestampTZ, which holds the offset in minutes.
        /// </summary>
        private DateTime m_TimestampDT;

        public Boolean TimestampDTSet = false ;

        
        
        /// <summary>
        /// Offset in whole minutes. It is nullable, and stays null if neither Timestamp nor
        /// TimestampTZ is assigned and no TimestampTZ element is read.
        /// </summary>
        private Int32? m_TimestampTZ;

        public Boolean TimestampTZSet = false ;

        
        
        private String m_Comments;

        public Boolean CommentsSet = false ;

        
        
        private TextType m_CommentsTextType;

        public Boolean CommentsTextTypeSet = false ;

        
        
        private ObjectChangeType m_ChangeType;

        public Boolean ChangeTypeSet = false ;

        
        
        private String m_ExtendedChangeType;

        public Boolean ExtendedChangeTypeSet = false ;

        
        
        private ClassID m_ClassID;

        public Boolean ClassIDSet = false ;

        
        
        private String m_SnapshotLabel;

        public Boolean SnapshotLabelSet = false ;

        
        
        private Boolean m_IsAutoExport;

        public Boolean IsAutoExportSet = false ;

        
        
        private Boolean m_HasSnapshot;

        public Boolean HasSnapshotSet = false ;

        
        
        private DateTime? m_SnapshotExpirationDate;

        public Boolean SnapshotExpirationDateSet = false ;

        
        
        private String m_UserName;

        public Boolean UserNameSet = false ;

        
        
        private String m_ObjectDescription;

        public Boolean ObjectDescriptionSet = false ;

        #endregion
        #region Public Accessors

        public Guid? ObjectOID { get { return m_ObjectOID; } set { m_ObjectOID = value; ObjectOIDSet = true; } }

        public Guid RecordID { get { return m_RecordID; } set { m_RecordID = value; RecordIDSet = true; } }

        public DateTime TimestampDT { get { return m_TimestampDT; } set { m_TimestampDT = value; TimestampDTSet = true; } }

        /// <summary>
        /// Not a stored value and has no flag of its own. The getter rebuilds a DateTimeOffset from
        /// TimestampDT and TimestampTZ through DateTimeHandling. The setter splits one into those
        /// two properties, raising both their flags. For an offset of +05:30 it stores 330 in
        /// TimestampTZ, and for -04:00 it stores -240. The Int32 cast loses nothing, because a
        /// DateTimeOffset offset is always a whole number of minutes.
        /// </summary>
        [System.Runtime.Serialization.IgnoreDataMember]
        [XmlIgnore]
        
        public virtual DateTimeOffset Timestamp { get { return DateTimeHandling.ReadDateTimeOffset(TimestampDT, TimestampTZ).Value; } set { TimestampDT = DateTimeHandling.ToUTCDateTime(value); TimestampTZ = (Int32)value.Offset.TotalMinutes; } }

        public Int32? TimestampTZ { get { return m_TimestampTZ; } set { m_TimestampTZ = value; TimestampTZSet = true; } }

        public String Comments { get { return m_Comments; } set { m_Comments = value; CommentsSet = true; } }

        public TextType CommentsTextType { get { return m_CommentsTextType; } set { m_CommentsTextType = value; CommentsTextTypeSet = true; } }

        public ObjectChangeType ChangeType { get { return m_ChangeType; } set { m_ChangeType = value; ChangeTypeSet = true; } }

        public String ExtendedChangeType { get { return m_ExtendedChangeType; } set { m_ExtendedChangeType = value; ExtendedChangeTypeSet = true; } }

        /// <summary>
        /// The property has the same name as its type. C# resolves each use by context, so in
        /// TryReadXml the generic argument ClassID names the type while this.ClassID names the
        /// property.
        /// </summary>
        public ClassID ClassID { get { return m_ClassID; } set { m_ClassID = value; ClassIDSet = true; } }

        public String SnapshotLabel { get { return m_SnapshotLabel; } set { m_SnapshotLabel = value; SnapshotLabelSet = true; } }

        public Boolean IsAutoExport { get { return m_IsAutoExport; } set { m_IsAutoExport = value; IsAutoExportSet = true; } }

        public Boolean HasSnapshot { get { return m_HasSnapshot; } set { m_HasSnapshot = value; HasSnapshotSet = true; } }

        public DateTime? SnapshotExpirationDate { get { return m_SnapshotExpirationDate; } set { m_SnapshotExpirationDate = value; SnapshotExpirationDateSet = true; } }

        public String UserName { get { return m_UserName; } set { m_UserName = value; UserNameSet = true; } }

        public String ObjectDescription { get { return m_ObjectDescription; } set { m_ObjectDescription = value; ObjectDescriptionSet = true; } }

        #endregion

        #region Constructors
        
        #region Empty Constructor
                        
        public ObjectChangeLogDTO ()
        {
                    }
        #endregion
        #endregion

        #region Override Functions

        public override String ClassKeyName { get { return "ObjectChangeLog"; } }

        
        #endregion

        
        #region Load and Save

        /// <summary>
        /// The base class gets first claim on each element, then the name is matched against this
        /// record's fields. TimestampDT and TimestampTZ arrive as separate elements, each raising
        /// only its own flag, so a document carrying just one leaves the other field unchanged and
        /// unflagged.
        /// </summary>
        protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
        {
            if (base.TryReadXml(context, reader))
            {
                return true;
            }

            switch(reader.LocalName)
            {

                case "ObjectOID":
                
                // Read as Guid? to match the nullable field.
                m_ObjectOID = XmlUtil.ReadValue<Guid?>(reader, this.ObjectOID);
                ObjectOIDSet = true;
                return true;
                
                case "RecordID":
                
                m_RecordID = XmlUtil.ReadValue<Guid>(reader, this.RecordID);
                RecordIDSet = true;
                return true;
                
                case "TimestampDT":
                
                m_TimestampDT = XmlUtil.ReadValue<DateTime>(reader, this.TimestampDT);
                TimestampDTSet = true;
                return true;
                
                case "TimestampTZ":
                
                m_TimestampTZ = XmlUtil.ReadValue<Int32?>(reader, this.TimestampTZ);
                TimestampTZSet = true;
                return true;
                
                case "Comments":
                
                m_Comments = XmlUtil.ReadValue<String>(reader, this.Comments);
                CommentsSet = true;
                return true;
                
                case "CommentsTextType":
                
                m_CommentsTextType = XmlUtil.ReadValue<TextType>(reader, this.CommentsTextType);
                CommentsTextTypeSet = true;
                return true;
                
                case "ChangeType":
                
                m_ChangeType = XmlUtil.ReadValue<ObjectChangeType>(reader, this.ChangeType);
                ChangeTypeSet = true;
                return true;
                
                case "ExtendedChangeType":
                
                m_ExtendedChangeType = XmlUtil.ReadValue<String>(reader, this.ExtendedChangeType);
                ExtendedChangeTypeSet = true;
                return true;
                
                case "ClassID":
                
                // The type argument is the ClassID type; the second argument is the property of
                // the same name.
                m_ClassID = XmlUtil.ReadValue<ClassID>(reader, this.ClassID);
                ClassIDSet = true;
                return true;
                
                case "SnapshotLabel":
                
                m_SnapshotLabel = XmlUtil.ReadValue<String>(reader, this.SnapshotLabel);
                SnapshotLabelSet = true;
                return true;
                
                case "IsAutoExport":
                
                m_IsAutoExport = XmlUtil.ReadValue<Boolean>(reader, this.IsAutoExport);
                IsAutoExportSet = true;
                return true;
                
                case "HasSnapshot":
                
                m_HasSnapshot = XmlUtil.ReadValue<Boolean>(reader, this.HasSnapshot);
                HasSnapshotSet = true;
                return true;
                
                case "SnapshotExpirationDate":
                
                m_SnapshotExpirationDate = XmlUtil.ReadValue<DateTime?>(reader, this.SnapshotExpirationDate);
                SnapshotExpirationDateSet = true;
                return true;
                
                case "UserName":
                
                m_UserName = XmlUtil.ReadValue<String>(reader, this.UserName);
                UserNameSet = true;
                return true;
                
                case "ObjectDescription":
                
                m_ObjectDescription = XmlUtil.ReadValue<String>(reader, this.ObjectDescription);
                ObjectDescriptionSet = true;
                return true;
                
                
                
                        
                default:
                    // Unmatched names go to CustomReadXml, which decides whether the element
                    // counts as consumed.
                    return CustomReadXml(context, reader);
            }

        }

        /// <summary>
        /// When context.WrittenObjects already holds this instance, it emits a ref attribute with
        /// UniqueID and stops. Otherwise it writes the base content and stops there if IsReference
        /// is true. If not, it writes each flagged value in declaration order, then hands off to
        /// CustomWriteXml. This type has no related collections, so the last value goes straight to
        /// the custom hook.
        /// </summary>
        public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
        {
            if (context.WrittenObjects.Contains(this))
            {
                // Must precede base.WriteXml, since an XmlWriter accepts an attribute only before
                // the current element gets child content.
                writer.WriteAttributeString("ref", this.UniqueID.ToString());
                return;
            }

            base.WriteXml(context, writer);

            if(IsReference)
            {
                return;
            }

            
            // ObjectOID is written whenever its flag is raised, including when it holds null.
            if (ObjectOIDSet)
            {
                XmlUtil.WriteValue(writer, TargetDTOVersion, "ObjectOID", this.ObjectOID);
            }   
            
            if (RecordIDSet)
            {
                XmlUtil.WriteValue(writer, TargetDTOVersion, "RecordID", this.RecordID);
            }   
            
            // The two timestamp parts are written independently, each by its own flag. Setting
            // Timestamp raises both, so in that case both go out together.
            if (TimestampDTSet)
            {
                XmlUtil.WriteValue(writer, TargetDTOVersion, "TimestampDT", this.TimestampDT);
            }   
            
            if (TimestampTZSet)
            {
                XmlUtil.WriteValue(writer, TargetDTOVersion, "TimestampTZ", this.TimestampTZ);
            }   
            
            if (CommentsSet)
            {
                XmlUtil.WriteValue(writer, TargetDTOVersion, "Comments", this.Comments);
            }   
            
            if (CommentsTextTypeSet)
            {
                XmlUtil.WriteValue(writer, TargetDTOVersion, "CommentsTextType", this.CommentsTextType);
            }   
            
            if (ChangeTypeSet)
            {
                XmlUtil.WriteValue(writer, TargetDTOVersion, "ChangeType", this.ChangeType);
            }   
            
            if (ExtendedChangeTypeSet)
            {
                XmlUtil.WriteValue(writer, TargetDTOVersion, "ExtendedChangeType", this.ExtendedChangeType);
            }   
            
            if (ClassIDSet)
            {
                XmlUtil.WriteValue(writer, TargetDTOVersion, "ClassID", this.ClassID);
            }   
            
            if (SnapshotLabelSet)
            {
                XmlUtil.WriteValue(writer, TargetDTOVersion, "SnapshotLabel", this.SnapshotLabel);
            }   
            
            if (IsAutoExportSet)
            {
                XmlUtil.WriteValue(writer, TargetDTOVersion, "IsAutoExport", this.IsAutoExport);
            }   
            
            // An explicit false is written because HasSnapshotSet is true; a HasSnapshot never
            // assigned or read is skipped.
            if (HasSnapshotSet)
            {
                XmlUtil.WriteValue(writer, TargetDTOVersion, "HasSnapshot", this.HasSnapshot);
            }   
            
            if (SnapshotExpirationDateSet)
            {
                XmlUtil.WriteValue(writer, TargetDTOVersion, "SnapshotExpirationDate", this.SnapshotExpirationDate);
            }   
            
            if (UserNameSet)
            {
                XmlUtil.WriteValue(writer, TargetDTOVersion, "UserName", this.UserName);
            }   
            
            if (ObjectDescriptionSet)
            {
                XmlUtil.WriteValue(writer, TargetDTOVersion, "ObjectDescription", this.ObjectDescription);
            }   
            
            
            
            
            

           
            // Last step, after every flagged value.
            CustomWriteXml(context, writer);
        }

        #endregion

        
    }
}
