using System;
using System.Xml;
using System.Runtime.Serialization;
using System.Xml.Serialization;

using RenroTia.adTempus.Shared;
using RenroTia.adTempus.Resources;

namespace RenroTia.adTempus.EntityCore
{
    /// <summary>
    /// Represents a task that restarts a computer
    /// </summary>
    /// <seealso cref="RenroTia.adTempus.EntityCore.TaskDTO" />
    public class RestartComputerTaskDTO : TaskDTO, IXmlSerializable
    {
        /// <summary>
        /// This new Keys hides the inherited one. Elements handled by TaskDTO are read by
        /// base.TryReadXml before this enum is consulted.
        /// </summary>
        [DataContract]
        new public enum Keys
        {
            [EnumMember]
            ShutdownOptions,
            [EnumMember]
            Delay,
            [EnumMember]
            WarningMessage,
            [EnumMember]
            TargetComputer,
        }

        private ShutdownOptions	m_ShutdownOptions;
        /// <summary>Indicates whether the  ShutdownOptions property is set</summary>
        public bool            ShutdownOptionsSet;

        /// <summary>
        /// An unset Delay reads as 0. DelaySet tells an explicit 0 apart from "not given".
        /// </summary>
        private Int32	m_Delay;
        /// <summary>Indicates whether the  Delay property is set</summary>
        public bool    DelaySet;

        private String	m_WarningMessage;
        /// <summary>Indicates whether the  WarningMessage property is set</summary>
        public bool		WarningMessageSet;

        private String	m_TargetComputer;
        /// <summary>Indicates whether the  TargetComputer property is set</summary>
        public bool		TargetComputerSet;

        /// <summary>
        /// Initializes a new instance of the <see cref="RestartComputerTaskDTO"/> class.
        /// </summary>
        public RestartComputerTaskDTO()
        {}

        /// <summary>Gets the value to use for class key</summary>
        public override String ClassKeyName { get { return nameof(ClassID.RestartComputerTask); } }
        /// <summary>Returns a value identifying the type of object this <see cref="ADTObjectDTO" /> represents</summary>
        [IgnoreDataMember]
        [XmlIgnore]
        public override ClassID CID { get { return ClassID.RestartComputerTask; } }

        #region **** ShutdownOptions
        /// <summary>Gets or sets the shutdown options</summary>
        public ShutdownOptions ShutdownOptions
        {
            get { return m_ShutdownOptions; }
            set { m_ShutdownOptions = value; ShutdownOptionsSet = true; }
        }
        #endregion

        #region **** Delay
        /// <summary>Gets or sets the delay.</summary>
        public Int32	Delay
        {
            get { return m_Delay; }
            set { m_Delay = value; DelaySet = true; }
        }
        #endregion

        #region **** WarningMessage
        /// <summary>Gets or sets the warning message.</summary>
        public String	WarningMessage
        {
            get { return m_WarningMessage; }
            set { m_WarningMessage = value; WarningMessageSet = true; }
        }
        #endregion

        #region **** TargetComputer
        /// <summary>Gets or sets the target computer</summary>
        public String	TargetComputer
        {
            get { return m_TargetComputer; }
            set { m_TargetComputer = value; TargetComputerSet = true; }
        }
        #endregion

        /// <summary>
        /// Attempts to read a single XML element, returning <c>true</c> if the element was handled.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <param name="reader">The reader.</param>
        protected override bool	TryReadXml(DTOSerializationContext context, XmlReader reader)
        {
            // Task-level elements are handled by the base first. Only names it does not claim
            // reach the switch below.
            if (base.TryReadXml(context, reader))	return true;

            switch (reader.LocalName)
            {
                case nameof(Keys.ShutdownOptions):
                    m_ShutdownOptions = XmlUtil.ReadValue<ShutdownOptions>(reader, ShutdownOptions);
                    ShutdownOptionsSet = true;
                    break;

                case nameof(Keys.Delay):
                    m_Delay = XmlUtil.ReadValue(reader, Delay);
                    DelaySet = true;
                    break;

                case nameof(Keys.WarningMessage):
                    m_WarningMessage = XmlUtil.ReadValue(reader, WarningMessage);
                    WarningMessageSet = true;
                    break;

                case nameof(Keys.TargetComputer):
                    m_TargetComputer = XmlUtil.ReadValue(reader, TargetComputer);
                    TargetComputerSet = true;
                    break;
                
                default:
                    // Names unknown to both this class and TaskDTO go to CustomReadXml, which
                    // decides whether they count as handled.
                    return CustomReadXml(context, reader);
            }
            return  true;
        }


        /// <summary>Serializes this object to XML</summary>
        /// <param name="context">The context.</param>
        /// <param name="writer">The writer.</param>
        public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
        {
            // A task already written in this pass is emitted only as a "ref" attribute with its
            // UniqueID, which avoids duplicating it and looping on cycles.
            if (context.WrittenObjects.Contains(this))
            {
                writer.WriteAttributeString("ref", UniqueID.ToString());
                return;
            }

            base.WriteXml(context, writer);
            // For a reference-only write, the base output is enough, and the restart-specific
            // fields are skipped.
            if (IsReference)  return;

            // Each field is written only when its Set flag is true, so the absence of an element
            // means the value was never assigned.
            if (ShutdownOptionsSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, nameof(Keys.ShutdownOptions), ShutdownOptions);

            if (DelaySet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, nameof(Keys.Delay), Delay);

            if (WarningMessageSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, nameof(Keys.WarningMessage), WarningMessage);

            if (TargetComputerSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, nameof(Keys.TargetComputer), TargetComputer);

            CustomWriteXml(context, writer);
        }
    }
}
