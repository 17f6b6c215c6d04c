/*
 * Holds one option as a name, a string value and a few descriptive fields, and moves them to and
 * from XML. Each value's setter, and its matching case in TryReadXml, raises a public Set flag.
 * WriteXml writes only the flagged values, so an option built with a few assignments produces only
 * those elements. Reading lets the base class claim an element first; writing starts with the ref
 * check and the base content.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using RenroTia.adTempus.Shared;

#pragma warning disable 108


namespace RenroTia.adTempus.EntityCore
{
    public partial class OptionDTO : DTOBase, System.Xml.Serialization.IXmlSerializable
    
    {
        #region Private Fields

        /// <summary>
        /// Each field is paired with a public flag that starts false and gates its output in
        /// WriteXml.
        /// </summary>
        private String m_OptionName;

        public Boolean OptionNameSet = false ;

        
        
        /// <summary>
        /// Held as a string whatever the option's type; this class does no conversion on it.
        /// </summary>
        private String m_OptionValue;

        public Boolean OptionValueSet = false ;

        
        
        private OptionType m_OptionType;

        public Boolean OptionTypeSet = false ;

        
        
        /// <summary>
        /// Nullable. Once assigned or read, even a null is flagged and passed to the writer.
        /// </summary>
        private Int32? m_HelpContext;

        public Boolean HelpContextSet = false ;

        
        
        private String m_DescriptionStringResource;

        public Boolean DescriptionStringResourceSet = false ;

        
        
        /// <summary>
        /// A plain Int32 with no enumeration applied here, read and written as a number.
        /// </summary>
        private Int32 m_ValueType;

        public Boolean ValueTypeSet = false ;

        
        
        /// <summary>
        /// Non-nullable, so the field always holds some Guid; only OwnerOIDSet shows whether one
        /// was supplied.
        /// </summary>
        private Guid m_OwnerOID;

        public Boolean OwnerOIDSet = false ;

        #endregion
        #region Public Accessors

        public String OptionName { get { return m_OptionName; } set { m_OptionName = value; OptionNameSet = true; } }

        public String OptionValue { get { return m_OptionValue; } set { m_OptionValue = value; OptionValueSet = true; } }

        public OptionType OptionType { get { return m_OptionType; } set { m_OptionType = value; OptionTypeSet = true; } }

        public Int32? HelpContext { get { return m_HelpContext; } set { m_HelpContext = value; HelpContextSet = true; } }

        public String DescriptionStringResource { get { return m_DescriptionStringResource; } set { m_DescriptionStringResource = value; DescriptionStringResourceSet = true; } }

        public Int32 ValueType { get { return m_ValueType; } set { m_ValueType = value; ValueTypeSet = true; } }

        public Guid OwnerOID { get { return m_OwnerOID; } set { m_OwnerOID = value; OwnerOIDSet = true; } }

        #endregion

        #region Constructors
        
        #region Empty Constructor
                        
        public OptionDTO ()
        {
                    }
        #endregion
        #endregion

        #region Override Functions

        /// <summary>
        /// Literal key returned for every instance of this class.
        /// </summary>
        public override String ClassKeyName { get { return "Option"; } }

        
        #endregion

        
        #region Load and Save

        /// <summary>
        /// Gives the base class first claim on each element, then matches the local name against
        /// the seven fields here. A match stores the value read by XmlUtil.ReadValue straight into
        /// the field and raises its flag; unmatched names go to CustomReadXml.
        /// </summary>
        protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
        {
            if (base.TryReadXml(context, reader))
            {
                return true;
            }

            switch(reader.LocalName)
            {

                case "OptionName":
                
                m_OptionName = XmlUtil.ReadValue<String>(reader, this.OptionName);
                OptionNameSet = true;
                return true;
                
                case "OptionValue":
                
                m_OptionValue = XmlUtil.ReadValue<String>(reader, this.OptionValue);
                OptionValueSet = true;
                return true;
                
                case "OptionType":
                
                // The type argument names the OptionType enumeration; the second argument is the
                // property of the same name.
                m_OptionType = XmlUtil.ReadValue<OptionType>(reader, this.OptionType);
                OptionTypeSet = true;
                return true;
                
                case "HelpContext":
                
                m_HelpContext = XmlUtil.ReadValue<Int32?>(reader, this.HelpContext);
                HelpContextSet = true;
                return true;
                
                case "DescriptionStringResource":
                
                m_DescriptionStringResource = XmlUtil.ReadValue<String>(reader, this.DescriptionStringResource);
                DescriptionStringResourceSet = true;
                return true;
                
                case "ValueType":
                
                m_ValueType = XmlUtil.ReadValue<Int32>(reader, this.ValueType);
                ValueTypeSet = true;
                return true;
                
                case "OwnerOID":
                
                m_OwnerOID = XmlUtil.ReadValue<Guid>(reader, this.OwnerOID);
                OwnerOIDSet = true;
                return true;
                
                
                
                        
                default:
                    return CustomReadXml(context, reader);
            }

        }

        /// <summary>
        /// Emits only a ref attribute if this instance is already in context.WrittenObjects.
        /// Otherwise it writes the base content and stops if IsReference is true. If not, it writes
        /// each flagged value in declaration order, followed by CustomWriteXml.
        /// </summary>
        public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
        {
            if (context.WrittenObjects.Contains(this))
            {
                // Stays ahead of base.WriteXml because attributes can only be written before child
                // content.
                writer.WriteAttributeString("ref", this.UniqueID.ToString());
                return;
            }

            base.WriteXml(context, writer);

            if(IsReference)
            {
                return;
            }

            
            // An OptionName assigned null is still written, because the check is on the flag, not
            // the value.
            if (OptionNameSet)
            {
                XmlUtil.WriteValue(writer, TargetDTOVersion, "OptionName", this.OptionName);
            }   
            
            if (OptionValueSet)
            {
                XmlUtil.WriteValue(writer, TargetDTOVersion, "OptionValue", this.OptionValue);
            }   
            
            if (OptionTypeSet)
            {
                XmlUtil.WriteValue(writer, TargetDTOVersion, "OptionType", this.OptionType);
            }   
            
            if (HelpContextSet)
            {
                XmlUtil.WriteValue(writer, TargetDTOVersion, "HelpContext", this.HelpContext);
            }   
            
            if (DescriptionStringResourceSet)
            {
                XmlUtil.WriteValue(writer, TargetDTOVersion, "DescriptionStringResource", this.DescriptionStringResource);
            }   
            
            if (ValueTypeSet)
            {
                XmlUtil.WriteValue(writer, TargetDTOVersion, "ValueType", this.ValueType);
            }   
            
            if (OwnerOIDSet)
            {
                XmlUtil.WriteValue(writer, TargetDTOVersion, "OwnerOID", this.OwnerOID);
            }   
            
            
            
            
            

           
            // Runs after the last flagged value.
            CustomWriteXml(context, writer);
        }

        #endregion

        
    }
}
