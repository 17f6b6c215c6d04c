using System;

using System.Xml;
using System.Runtime.Serialization;
using System.Xml.Serialization;

using RenroTia.adTempus.Shared;
using RenroTia.adTempus.Resources;

namespace RenroTia.adTempus.EntityCore
{
    /// <summary>
    /// A response action that runs a script. It serializes the script and a flag saying whether the
    /// script may show a user interface, each only when set.
    /// </summary>
    public class ScriptActionDTO : ResponseActionDTO, IXmlSerializable
    {
        /// <summary>
        /// This new Keys hides the inherited one. Elements the base handles are read by
        /// base.TryReadXml before these names are checked.
        /// </summary>
        [DataContract]
        new public enum Keys
        {
            [EnumMember]
            AllowUserInterface,
            [EnumMember]
            Script,
        }

        /// <summary>
        /// An unset AllowUserInterface reads as false. AllowUserInterfaceSet tells an explicit
        /// false apart from "not given".
        /// </summary>
        private Boolean	m_AllowUserInterface;
        /// <summary>Indicates whether the  AllowUserInterface property is set</summary>
        public bool		AllowUserInterfaceSet;

        private ScriptDTO	m_Script;
        /// <summary>Indicates whether the  Script property is set</summary>
        public bool		ScriptSet;

        #region **** AllowUserInterface
        /// <summary>Gets or sets a value indicating whether [allow user interface].</summary>
        public Boolean	AllowUserInterface
        {
            get { return m_AllowUserInterface; }
            set { m_AllowUserInterface = value; AllowUserInterfaceSet = true; }
        }
        #endregion

        /// <summary>
        /// Initializes a new instance of the <see cref="ScriptActionDTO"/> class.
        /// </summary>
        public ScriptActionDTO()
        {}

        /// <summary>Gets the value to use for class key</summary>
        public override String ClassKeyName { get { return nameof(ClassID.ScriptAction); } }
        /// <summary>Returns a value identifying the type of object this <see cref="ADTObjectDTO" /> represents</summary>
        [IgnoreDataMember]
        [XmlIgnore]
        public override ClassID CID { get { return ClassID.ScriptAction; } }

        #region **** Script
        /// <summary>
        /// Gets or sets the script DTO to execute.
        /// </summary>
        public ScriptDTO	Script
        {
            get { return m_Script; }
            set { m_Script = value; ScriptSet = true; }
        }
        #endregion

        /// <summary>
        /// Attempts to read a single XML element, returning <c>true</c> if the element was handled.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <param name="reader">The reader.</param>
        protected override bool	TryReadXml(DTOSerializationContext context, XmlReader reader)
        {
            // Base-class elements are consumed before the switch. A name shared with the base
            // would never reach this class.
            if (base.TryReadXml(context, reader))	return true;

            switch (reader.LocalName)
            {
                case nameof(Keys.AllowUserInterface):
                    m_AllowUserInterface = XmlUtil.ReadValue(reader, AllowUserInterface);
                    AllowUserInterfaceSet = true;
                    break;

                case nameof(Keys.Script):
                    // ReadRelatedDTO fills both the field and ScriptSet through out parameters.
                    ReadRelatedDTO<ScriptDTO>(context, reader, nameof(Keys.Script), out m_Script, out ScriptSet);
                    break;
                
                default:
                    return CustomReadXml(context, reader);
            }
            return  true;
        }


        /// <summary>Serializes this object to XML</summary>
        /// <param name="context">The context.</param>
        /// <param name="writer">The writer.</param>
        public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
        {
            // An action already written in this pass is emitted only as a "ref" attribute with its
            // UniqueID.
            if (context.WrittenObjects.Contains(this))
            {
                writer.WriteAttributeString("ref", UniqueID.ToString());
                return;
            }

            base.WriteXml(context, writer);
            // Reference-only writes stop after the base output.
            if (IsReference)  return;

            if (AllowUserInterfaceSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, nameof(Keys.AllowUserInterface), AllowUserInterface);

            // The script is written through WriteRelatedDTO, so a script object shared elsewhere
            // in the graph becomes a reference there.
            if (ScriptSet)
                WriteRelatedDTO(context, writer, nameof(Keys.Script), Script);

            CustomWriteXml(context, writer);
        }
    }
}
