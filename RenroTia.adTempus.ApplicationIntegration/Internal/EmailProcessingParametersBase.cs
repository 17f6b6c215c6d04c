/*
 * Base parameter set for E-Mail Processing scripts. The mail message is kept out of serialization
 * and created lazily, and both members are virtual so a derived class can replace them.
 */
using System;
using System.Net.Mail;
using System.Runtime.Serialization;
using System.Xml.Serialization;
using RenroTia.adTempus.Shared;
using RenroTia.adTempus.Shared.Attributes;
namespace RenroTia.adTempus.ApplicationIntegration.Internal
{
    /// <exclude />
    [DataContract]
    [InternalUse]
    public class EmailProcessingParametersBase : ScriptParameters, IEmailProcessingParameters
    {
        /// <summary>
        /// Excluded from binary, data contract and XML serialization, so a MailMessage does not
        /// travel with serialized parameters.
        /// </summary>
        [NonSerialized]
        [IgnoreDataMember]
        [XmlIgnore]
        protected MailMessage m_Message;

        /// <summary>
        /// Default constructor
        /// </summary>
        public EmailProcessingParametersBase()
        {
        }

        [XmlIgnore]
        [IgnoreDataMember]
        public virtual MailMessage Message 
        {
            get
            {
                // Created on first read, so Message does not return null; after a serialization
                // round trip it starts again as a new empty message.
                if (m_Message == null) { m_Message = new MailMessage(); }
                return m_Message;
            }
        }


        [XmlIgnore]
        [IgnoreDataMember]
        public virtual string MessageBodyPlainText
        {
            // This base returns an empty string regardless of what Message holds.
            get { return ""; }
        }
    }
}
