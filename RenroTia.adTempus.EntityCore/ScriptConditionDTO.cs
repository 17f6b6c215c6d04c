using System;

using System.Xml;
using System.Runtime.Serialization;
using System.Xml.Serialization;

using RenroTia.adTempus.Shared;
using RenroTia.adTempus.Resources;

namespace RenroTia.adTempus.EntityCore
{
    /// <summary>
    /// Represents a ScriptCondition
    /// </summary>
    public class ScriptConditionDTO : ConditionDTO, IXmlSerializable
    {
        /// <summary>
        /// This new Keys hides the inherited one. ConditionDTO elements are read by the base before
        /// these names are checked.
        /// </summary>
        [DataContract]
        new public enum Keys
        {
            [EnumMember]
            Options,
            [EnumMember]
            Script,
        }

        /// <summary>
        /// An unset Options holds the enum's default value. OptionsSet tells whether a value was
        /// actually given.
        /// </summary>
        private ScriptConditionOptions	m_Options;
        /// <summary>Indicates whether the  Options property is set</summary>
        public bool					OptionsSet;

        private ScriptDTO	m_Script;
        /// <summary>Indicates whether the  Script property is set</summary>
        public bool					ScriptSet;

        #region **** Options
        /// <summary>Gets or sets the options.</summary>
        public ScriptConditionOptions	Options
        {
            get { return m_Options; }
            set { m_Options = value; OptionsSet = true; }
        }
        #endregion

        /// <summary>
        /// Initializes a new instance of the <see cref="ScriptConditionDTO"/> class.
        /// </summary>
        public ScriptConditionDTO()
        {}

        /// <summary>Gets the value to use for class key</summary>
        public override String ClassKeyName { get { return nameof(ClassID.ScriptCondition); } }
        /// <summary>Returns a value identifying the type of object this <see cref="ADTObjectDTO" /> represents</summary>
        [IgnoreDataMember]
        [XmlIgnore]
        public override ClassID CID { get { return ClassID.ScriptCondition; } }

        #region **** Script
        /// <summary>Gets or sets the script.</summary>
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
            // Condition-level elements are handled by the base first. Only names it does not claim
            // reach this switch.
            if (base.TryReadXml(context, reader))	return true;

            switch (reader.LocalName)
            {
                case nameof(Keys.Options):
                    m_Options = XmlUtil.ReadValue<ScriptConditionOptions>(reader, Options);
                    OptionsSet = true;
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
            // A condition already written in this pass is emitted only as a "ref" attribute with
            // its UniqueID, which avoids duplicating it and looping on cycles.
            if (context.WrittenObjects.Contains(this))
            {
                writer.WriteAttributeString("ref", UniqueID.ToString());
                return;
            }

            base.WriteXml(context, writer);
            // Reference-only writes stop after the base output.
            if (IsReference)  return;

            // Each field is written only when its Set flag is true, so a missing element means the
            // value was never assigned.
            if (OptionsSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, nameof(Keys.Options), Options);

            if (ScriptSet)
                WriteRelatedDTO(context, writer, nameof(Keys.Script), Script);

            CustomWriteXml(context, writer);
        }
    }
}
