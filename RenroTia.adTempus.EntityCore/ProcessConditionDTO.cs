/*
 * Adds a condition type, a process name and options to the inherited condition data, and moves
 * them to and from XML. Each value has a public Set flag, raised by its setter and by TryReadXml.
 * WriteXml writes only flagged values, after the base content. The class reports a fixed ClassID
 * and key name.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using RenroTia.adTempus.Shared;

#pragma warning disable 108


namespace RenroTia.adTempus.EntityCore
{
    public partial class ProcessConditionDTO : ConditionDTO, System.Xml.Serialization.IXmlSerializable
    
    {
        #region Private Fields

        /// <summary>
        /// Each of the three fields pairs with a public flag that decides whether WriteXml emits
        /// it.
        /// </summary>
        private ProcessConditionType m_ConditionType;

        public Boolean ConditionTypeSet = false ;

        
        
        private String m_ProcessName;

        public Boolean ProcessNameSet = false ;

        
        
        private ProcessConditionOptions m_Options;

        public Boolean OptionsSet = false ;

        #endregion
        #region Public Accessors

        public ProcessConditionType ConditionType { get { return m_ConditionType; } set { m_ConditionType = value; ConditionTypeSet = true; } }

        public String ProcessName { get { return m_ProcessName; } set { m_ProcessName = value; ProcessNameSet = true; } }

        public ProcessConditionOptions Options { get { return m_Options; } set { m_Options = value; OptionsSet = true; } }

        #endregion

        #region Constructors
        
        #region Empty Constructor
                        
        public ProcessConditionDTO ()
        {
                    }
        #endregion
        #endregion

        #region Override Functions

        public override String ClassKeyName { get { return "ProcessCondition"; } }

        
        
        
        
        /// <summary>
        /// Constant for the class and excluded from data-contract and XmlSerializer output, so it
        /// needs no field or flag.
        /// </summary>
        [System.Runtime.Serialization.IgnoreDataMember]
        [XmlIgnore]
        
        public override ClassID CID
        {
            get
            {
                
                return ClassID.ProcessCondition;
                
            }
        }
        
        #endregion

        
        #region Load and Save

        /// <summary>
        /// The base class is asked first; only names it rejects reach the three cases here, and
        /// anything else goes to CustomReadXml.
        /// </summary>
        protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
        {
            if (base.TryReadXml(context, reader))
            {
                return true;
            }

            switch(reader.LocalName)
            {

                case "ConditionType":
                
                m_ConditionType = XmlUtil.ReadValue<ProcessConditionType>(reader, this.ConditionType);
                ConditionTypeSet = true;
                return true;
                
                case "ProcessName":
                
                m_ProcessName = XmlUtil.ReadValue<String>(reader, this.ProcessName);
                ProcessNameSet = true;
                return true;
                
                case "Options":
                
                // Like the others, Options is matched by element name rather than position, with
                // the field written directly and its flag raised by hand.
                m_Options = XmlUtil.ReadValue<ProcessConditionOptions>(reader, this.Options);
                OptionsSet = true;
                return true;
                
                
                
                        
                default:
                    return CustomReadXml(context, reader);
            }

        }

        /// <summary>
        /// A repeated instance becomes a ref attribute. Otherwise base content comes first, and
        /// unless IsReference is true, the three flagged values follow in declaration order.
        /// </summary>
        public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
        {
            if (context.WrittenObjects.Contains(this))
            {
                // Must stay before base.WriteXml, because attributes can only be written before
                // child content.
                writer.WriteAttributeString("ref", this.UniqueID.ToString());
                return;
            }

            base.WriteXml(context, writer);

            if(IsReference)
            {
                return;
            }

            
            // Written only when flagged, so a ConditionType left unassigned is absent from the
            // output even though the field holds the enumeration's default.
            if (ConditionTypeSet)
            {
                XmlUtil.WriteValue(writer, TargetDTOVersion, "ConditionType", this.ConditionType);
            }   
            
            if (ProcessNameSet)
            {
                XmlUtil.WriteValue(writer, TargetDTOVersion, "ProcessName", this.ProcessName);
            }   
            
            if (OptionsSet)
            {
                XmlUtil.WriteValue(writer, TargetDTOVersion, "Options", this.Options);
            }   
            
            
            
            
            

           
            // Last step, after the flagged values.
            CustomWriteXml(context, writer);
        }

        #endregion

        
    }
}
