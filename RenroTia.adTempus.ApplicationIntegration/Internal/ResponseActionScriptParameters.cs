/*
 * Data-contract carrier of response action inputs: the job event or custom event, the messages,
 * exit code, task result and default subject.
 */
using System.Runtime.Serialization;
using RenroTia.adTempus.Shared;
using RenroTia.adTempus.Shared.Attributes;
namespace RenroTia.adTempus.ApplicationIntegration.Internal
{
    /// <exclude />
    [DataContract]
    [InternalUse]
    public class ResponseActionScriptParameters : ScriptParameters, IResponseActionScriptParameters
    {
        /// <summary>
        /// The DataMember attribute is on this backing field rather than on the Messages property,
        /// so messages are serialized through the field.
        /// </summary>
        [DataMember]
        private Message[] m_Messages;
        /// <summary>
        /// Default constructor
        /// </summary>
        public ResponseActionScriptParameters()
        {
            // default(JobEvent) is the enum's zero value, the same value an unset field would
            // hold.
            EventID = default(JobEvent);
        }
        [DataMember]
        public JobEvent EventID { get; set; }
        /// <summary>
        /// CustomEventID has no default and stays null unless set.
        /// </summary>
        [DataMember]
        public string CustomEventID { get; set; }
        public Message[] Messages
        {
            // A null array, from construction or from assigning null, is replaced on read by an
            // empty one that is kept, so Messages does not return null.
            get { if (m_Messages == null) { m_Messages = new Message[0]; } ; return m_Messages; }
            set { m_Messages = value; }
        }
        /// <summary>
        /// ExitCode, TaskResult and DefaultMessageSubject carry the DataMember attribute, so data
        /// contract serialization includes them.
        /// </summary>
        [DataMember]
        public int? ExitCode { get; set; }
        [DataMember]
        public string TaskResult { get; set; }
        [DataMember]
        public string DefaultMessageSubject { get; set; }
    }
}
