/*
 * Common base of the script parameter classes: each IScriptParameters member is a DataMember
 * auto-property with a public setter, so the host fills them and derived classes inherit their
 * serialization. DataContractSerializer does not run constructors, so any member missing from the
 * serialized data comes back null.
 */
using System;
using System.Runtime.Serialization;
using RenroTia.adTempus.Shared;
using RenroTia.adTempus.Shared.Attributes;
namespace RenroTia.adTempus.ApplicationIntegration.Internal
{
    /// <exclude />
    [DataContract]
    [InternalUse]
    public class ScriptParameters : IScriptParameters
    {
        /// <summary>
        /// System.Nullable&lt;Guid&gt; is the same type as the Guid? used further down; these
        /// members start as null.
        /// </summary>
        [DataMember]
        public System.Nullable<Guid> JobOID { get; set; }
        [DataMember]
        public System.Nullable<Guid> StepOID { get; set; }
        /// <summary>
        /// Nullable here, unlike the int StepNumber that IApplicationIntegration exposes.
        /// </summary>
        [DataMember]
        public int? StepNumber { get; set; }
        [DataMember]
        public string JobName { get; set; }
        [DataMember]
        public string JobGroupName { get; set; }
        [DataMember]
        public string JobQueueName { get; set; }
        [DataMember]
        public string StepDescription { get; set; }
        [DataMember]
        public DateTime? JobExecutionStart { get; set; }
        [DataMember]
        public DateTime? JobExecutionFinish { get; set; }
        [DataMember]
        public System.Nullable<Guid> JobGroupOID { get; set; }
        [DataMember]
        public System.Nullable<Guid> JobQueueOID { get; set; }
        [DataMember]
        public string JobFullName { get; set; }
        [DataMember]
        public DateTime? StepExecutionStart { get; set; }
        [DataMember]
        public DateTime? StepExecutionFinish { get; set; }
        /// <summary>
        /// JobStatus and StepStatus share the nullable JobState type, so one is not implied by the
        /// other.
        /// </summary>
        [DataMember]
        public JobState? JobStatus { get; set; }
        [DataMember]
        public JobState? StepStatus { get; set; }
        [DataMember]
        public Guid? ExecutionHistoryStepOID { get; set; }
        [DataMember]
        public Guid? ExecutionHistoryOID { get; set; }
        /// <summary>
        /// A nullable int here, while IApplicationIntegration exposes JobInstanceID as a string.
        /// </summary>
        [DataMember]
        public int? JobInstanceID { get; set; }
        [DataMember]
        public ExecutionType? ExecutionType { get; set; }
        [DataMember]
        public ClassID? TriggerClassID { get; set; }
    }
}
