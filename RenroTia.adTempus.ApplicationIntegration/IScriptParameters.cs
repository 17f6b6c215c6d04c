/*
 * Common read-only context that every typed parameter set inherits: identifiers, names and start
 * and finish times of the job, step, execution history, group and queue, plus job and step status,
 * execution type and trigger class.
 */
using System;
using RenroTia.adTempus.Shared;
namespace RenroTia.adTempus.ApplicationIntegration
{
    public interface IScriptParameters
    {
        /// <summary>
        /// Most members are nullable, so a script reading them must allow for a missing value.
        /// </summary>
        Guid? JobOID { get; }
        string JobName { get; }
        string JobFullName { get; }
        int? JobInstanceID { get; }
        Guid? ExecutionHistoryOID { get; }
        Guid? StepOID { get; }
        int? StepNumber { get; }
        string StepDescription { get; }
        Guid? ExecutionHistoryStepOID { get; }
        Guid? JobGroupOID { get; }
        string JobGroupName { get; }
        Guid? JobQueueOID { get; }
        string JobQueueName { get; }
        DateTime? JobExecutionStart { get; }
        DateTime? JobExecutionFinish { get; }
        DateTime? StepExecutionStart { get; }
        DateTime? StepExecutionFinish { get; }
        JobState? JobStatus { get; }
        JobState? StepStatus { get; }
        ExecutionType? ExecutionType { get; }
        ClassID? TriggerClassID { get; }
    }
}
