/*
 * Holds the settings of a notification task and moves them to and from XML. Each scalar value sits
 * in a private field paired with a public Set flag. The property setter and the XML reader both
 * raise that flag, and WriteXml emits only values whose flag is raised, so an unassigned value is
 * left out rather than written as its default. The two related collections are created on first
 * access, which also raises their flags. Reading offers each element to the base class first;
 * writing emits base output, then this type's values and collections, then the custom extras.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using RenroTia.adTempus.Shared;

#pragma warning disable 108


namespace RenroTia.adTempus.EntityCore
{
    public partial class NotificationTaskDTO : TaskDTO, System.Xml.Serialization.IXmlSerializable
    
    {
        #region Private Fields

        /// <summary>
        /// Each private field below is paired with the public flag after it. The flag starts false
        /// and is the only thing WriteXml checks, so a field that holds its default because nobody
        /// assigned it is never written out.
        /// </summary>
        private Int32 m_Severity;

        /// <summary>
        /// Public, so callers can read or clear it directly; setting it back to false drops the
        /// Severity element from the next write even though m_Severity keeps its value.
        /// </summary>
        public Boolean SeveritySet = false ;

        
        
        private String m_NotificationSubject;

        public Boolean NotificationSubjectSet = false ;

        
        
        private String m_NotificationMessage;

        public Boolean NotificationMessageSet = false ;

        
        
        private NotificationTaskOptions m_Options;

        public Boolean OptionsSet = false ;

        
        
        private Boolean m_SendConsoleOutput;

        public Boolean SendConsoleOutputSet = false ;

        
        
        private String m_FromName;

        public Boolean FromNameSet = false ;

        
        
        private String m_FromAddress;

        public Boolean FromAddressSet = false ;

        
        
        private String m_AdditionalHeaders;

        public Boolean AdditionalHeadersSet = false ;

        
        
        private MessageAddressMode m_MessageAddressMode;

        public Boolean MessageAddressModeSet = false ;

        
        
        private String m_AdditionalRecipientList;

        public Boolean AdditionalRecipientListSet = false ;

        
        
        private TextType m_BodyFormat;

        public Boolean BodyFormatSet = false ;

        
        
        private String m_BodySourceFile;

        public Boolean BodySourceFileSet = false ;

        
        
        private DTOCollection<FileCaptureSpecDTO> m_Attachments;

        public Boolean AttachmentsSet = false ;

        
        
        private DTOCollection<NotificationRecipientDTO> m_Recipients;

        public Boolean RecipientsSet = false ;

        #endregion
        #region Public Accessors

        /// <summary>
        /// Every setter below raises its flag even when the new value equals the old one or is
        /// null, so assigning null to a string still marks it to be passed to the writer.
        /// </summary>
        public Int32 Severity { get { return m_Severity; } set { m_Severity = value; SeveritySet = true; } }

        public String NotificationSubject { get { return m_NotificationSubject; } set { m_NotificationSubject = value; NotificationSubjectSet = true; } }

        public String NotificationMessage { get { return m_NotificationMessage; } set { m_NotificationMessage = value; NotificationMessageSet = true; } }

        public NotificationTaskOptions Options { get { return m_Options; } set { m_Options = value; OptionsSet = true; } }

        public Boolean SendConsoleOutput { get { return m_SendConsoleOutput; } set { m_SendConsoleOutput = value; SendConsoleOutputSet = true; } }

        public String FromName { get { return m_FromName; } set { m_FromName = value; FromNameSet = true; } }

        public String FromAddress { get { return m_FromAddress; } set { m_FromAddress = value; FromAddressSet = true; } }

        public String AdditionalHeaders { get { return m_AdditionalHeaders; } set { m_AdditionalHeaders = value; AdditionalHeadersSet = true; } }

        public MessageAddressMode MessageAddressMode { get { return m_MessageAddressMode; } set { m_MessageAddressMode = value; MessageAddressModeSet = true; } }

        public String AdditionalRecipientList { get { return m_AdditionalRecipientList; } set { m_AdditionalRecipientList = value; AdditionalRecipientListSet = true; } }

        public TextType BodyFormat { get { return m_BodyFormat; } set { m_BodyFormat = value; BodyFormatSet = true; } }

        public String BodySourceFile { get { return m_BodySourceFile; } set { m_BodySourceFile = value; BodySourceFileSet = true; } }

        #endregion

        #region Constructors
        
        #region Empty Constructor
                        
        public NotificationTaskDTO ()
        {
                    }
        #endregion
        #endregion

        #region Override Functions

        public override String ClassKeyName { get { return "NotificationTask"; } }

        
        
        
        
        [System.Runtime.Serialization.IgnoreDataMember]
        [XmlIgnore]
        
        public override ClassID CID
        {
            get
            {
                
                return ClassID.NotificationTask;
                
            }
        }
        
        #endregion

        #region Public Accessors to Related Objects
        
        
        /// <summary>
        /// Lazy accessor: the first get on a null field allocates an empty collection and raises
        /// AttachmentsSet. Merely reading this property therefore makes WriteXml emit an
        /// Attachments element even if nothing is ever added.
        /// </summary>
        public DTOCollection<FileCaptureSpecDTO> Attachments
        {
            get
            {
                if (m_Attachments == null)
                    {
                        m_Attachments = new DTOCollection<FileCaptureSpecDTO>();
                        AttachmentsSet = true;
                    }
                    
                    return m_Attachments;
                    
            }
            // Assigning null still raises the flag; the next get then replaces null with a fresh
            // empty collection.
            set
            {
                m_Attachments = value;
                AttachmentsSet = true;
            }
        }
        
        
        
        /// <summary>
        /// Same lazy pattern as Attachments: the first get on a null field creates an empty
        /// recipient collection and marks it set.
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
            set
            {
                m_Recipients = value;
                RecipientsSet = true;
            }
        }
        
        #endregion

        
        #region Load and Save

        /// <summary>
        /// Handles one element per call and returns true when that element was consumed here or by
        /// the base class. The base is asked first, so any element name it recognizes never reaches
        /// the cases below. For example, a FromName element is not taken by the base, matches its
        /// case, has its value read by XmlUtil into m_FromName, and raises FromNameSet.
        /// </summary>
        protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
        {
            if (base.TryReadXml(context, reader))
            {
                return true;
            }

            switch(reader.LocalName)
            {

                case "Severity":
                
                // The current property value is passed along with the reader. The result goes
                // straight into the field, bypassing the setter, so the flag is raised by hand on
                // the next line; every case below repeats this pattern.
                m_Severity = XmlUtil.ReadValue<Int32>(reader, this.Severity);
                SeveritySet = true;
                return true;
                
                case "NotificationSubject":
                
                m_NotificationSubject = XmlUtil.ReadValue<String>(reader, this.NotificationSubject);
                NotificationSubjectSet = true;
                return true;
                
                case "NotificationMessage":
                
                m_NotificationMessage = XmlUtil.ReadValue<String>(reader, this.NotificationMessage);
                NotificationMessageSet = true;
                return true;
                
                case "Options":
                
                m_Options = XmlUtil.ReadValue<NotificationTaskOptions>(reader, this.Options);
                OptionsSet = true;
                return true;
                
                case "SendConsoleOutput":
                
                m_SendConsoleOutput = XmlUtil.ReadValue<Boolean>(reader, this.SendConsoleOutput);
                SendConsoleOutputSet = true;
                return true;
                
                case "FromName":
                
                m_FromName = XmlUtil.ReadValue<String>(reader, this.FromName);
                FromNameSet = true;
                return true;
                
                case "FromAddress":
                
                m_FromAddress = XmlUtil.ReadValue<String>(reader, this.FromAddress);
                FromAddressSet = true;
                return true;
                
                case "AdditionalHeaders":
                
                m_AdditionalHeaders = XmlUtil.ReadValue<String>(reader, this.AdditionalHeaders);
                AdditionalHeadersSet = true;
                return true;
                
                case "MessageAddressMode":
                
                m_MessageAddressMode = XmlUtil.ReadValue<MessageAddressMode>(reader, this.MessageAddressMode);
                MessageAddressModeSet = true;
                return true;
                
                case "AdditionalRecipientList":
                
                m_AdditionalRecipientList = XmlUtil.ReadValue<String>(reader, this.AdditionalRecipientList);
                AdditionalRecipientListSet = true;
                return true;
                
                case "BodyFormat":
                
                m_BodyFormat = XmlUtil.ReadValue<TextType>(reader, this.BodyFormat);
                BodyFormatSet = true;
                return true;
                
                case "BodySourceFile":
                
                m_BodySourceFile = XmlUtil.ReadValue<String>(reader, this.BodySourceFile);
                BodySourceFileSet = true;
                return true;
                
                
                
                
                case "Attachments":
                    // Both the collection field and its flag are out arguments, so
                    // ReadRelatedCollection assigns them itself and nothing more is set here.
                    ReadRelatedCollection(context, reader, "Attachments", out m_Attachments, out AttachmentsSet);
                    return true;
                case "Recipients":
                    ReadRelatedCollection(context, reader, "Recipients", out m_Recipients, out RecipientsSet);
                    return true;
                
                        
                default:
                    // Names not matched above go to CustomReadXml, and its result becomes this
                    // method's result, so it decides whether an unknown element counts as
                    // consumed.
                    return CustomReadXml(context, reader);
            }

        }

        /// <summary>
        /// If context.WrittenObjects already holds this instance, only a ref attribute carrying its
        /// UniqueID is emitted, so a shared object appears in full once and later occurrences point
        /// back to it. Otherwise the base content is written first. Unless IsReference is true,
        /// each flagged value follows in declaration order, then the two collections, and finally
        /// CustomWriteXml.
        /// </summary>
        public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
        {
            if (context.WrittenObjects.Contains(this))
            {
                // This must stay ahead of base.WriteXml, because an XmlWriter accepts attributes
                // only before any child content of the open element.
                writer.WriteAttributeString("ref", this.UniqueID.ToString());
                return;
            }

            base.WriteXml(context, writer);

            // A reference object stops after whatever the base wrote, so none of the values below
            // are emitted for it.
            if(IsReference)
            {
                return;
            }

            
            // Flag checks, not null or default checks, decide output: a Severity explicitly set to
            // 0 is written, while an untouched one is not.
            if (SeveritySet)
            {
                XmlUtil.WriteValue(writer, TargetDTOVersion, "Severity", this.Severity);
            }   
            
            if (NotificationSubjectSet)
            {
                XmlUtil.WriteValue(writer, TargetDTOVersion, "NotificationSubject", this.NotificationSubject);
            }   
            
            if (NotificationMessageSet)
            {
                XmlUtil.WriteValue(writer, TargetDTOVersion, "NotificationMessage", this.NotificationMessage);
            }   
            
            if (OptionsSet)
            {
                XmlUtil.WriteValue(writer, TargetDTOVersion, "Options", this.Options);
            }   
            
            if (SendConsoleOutputSet)
            {
                XmlUtil.WriteValue(writer, TargetDTOVersion, "SendConsoleOutput", this.SendConsoleOutput);
            }   
            
            if (FromNameSet)
            {
                XmlUtil.WriteValue(writer, TargetDTOVersion, "FromName", this.FromName);
            }   
            
            if (FromAddressSet)
            {
                XmlUtil.WriteValue(writer, TargetDTOVersion, "FromAddress", this.FromAddress);
            }   
            
            if (AdditionalHeadersSet)
            {
                XmlUtil.WriteValue(writer, TargetDTOVersion, "AdditionalHeaders", this.AdditionalHeaders);
            }   
            
            if (MessageAddressModeSet)
            {
                XmlUtil.WriteValue(writer, TargetDTOVersion, "MessageAddressMode", this.MessageAddressMode);
            }   
            
            if (AdditionalRecipientListSet)
            {
                XmlUtil.WriteValue(writer, TargetDTOVersion, "AdditionalRecipientList", this.AdditionalRecipientList);
            }   
            
            if (BodyFormatSet)
            {
                XmlUtil.WriteValue(writer, TargetDTOVersion, "BodyFormat", this.BodyFormat);
            }   
            
            if (BodySourceFileSet)
            {
                XmlUtil.WriteValue(writer, TargetDTOVersion, "BodySourceFile", this.BodySourceFile);
            }   
            
            
            
            
            // The getter is reached here only when the flag is already true, so writing never
            // marks an untouched collection. A field that was assigned null is still turned into
            // an empty collection by the getter before it is written.
            if (AttachmentsSet)
            {
                WriteRelatedCollection(context, writer, "Attachments", this.Attachments);
            }

            if (RecipientsSet)
            {
                WriteRelatedCollection(context, writer, "Recipients", this.Recipients);
            }

           
            // Runs last, after every generated element, so anything it writes follows the
            // collections.
            CustomWriteXml(context, writer);
        }

        #endregion

        
    }
}
