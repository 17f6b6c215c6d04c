/*
 * Describes the read-only data of one job execution: its identifiers, execution type, agent,
 * status, chain and cycle identifiers, and optional start and finish times.
 */
using System;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
    public interface IJobInstance
    {
        Guid OID { get; }
        Guid JobOID { get; }
        ExecutionType ExecutionType { get; }
        Guid? AgentOID { get; }
        int InstanceID { get; }
        JobState Status { get; }
        Guid? ChainID { get; }
        string CycleID { get; }
        DateTimeOffset? ExecutionStart { get; }
        DateTimeOffset? ExecutionFinish { get; }
    }
}
