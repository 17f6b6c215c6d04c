using System.Collections.Generic;

namespace RenroTia.adTempus.Client.Collections
{
    /// <summary>
    /// The triggers of a job.
    /// </summary>
    public class TriggerCollection : List<ADTObject>
    {
    }

    /// <summary>
    /// The steps of a job.
    /// </summary>
    public class JobStepCollection : List<JobStep>
    {
    }

    /// <summary>
    /// The conditions of a job.
    /// </summary>
    public class ConditionCollection : List<ADTObject>
    {
    }

    /// <summary>
    /// The agents of a job.
    /// </summary>
    public class JobAgentJoinCollection : List<JobAgentJoin>
    {
    }

    /// <summary>
    /// The responses of a job.
    /// </summary>
    public class ResponseCollection : List<ADTObject>
    {
    }

    /// <summary>
    /// The access control entries of a security entity.
    /// </summary>
    public class AccessControlEntryCollection : List<AccessControlEntry>
    {
    }
}
