using System.Collections.Generic;
using System.Linq;
using RenroTia.adTempus.Client.Collections;
using RenroTia.adTempus.EntityCore;

namespace RenroTia.adTempus.Client
{
    /// <summary>
    /// A job: its name, group, queue and the triggers, steps, conditions, agents and responses it
    /// holds.
    /// </summary>
    public class Job : ADTObject
    {
        internal Job(DataContext dataContext, JobDTO dto)
            : base(dataContext, dto)
        {
        }

        private JobDTO JobDTO
        {
            get { return (JobDTO) DTO; }
        }

        /// <summary>
        /// The job's name.
        /// </summary>
        public override string Name
        {
            get { return JobDTO.Name; }
        }

        /// <summary>
        /// The group path and the name, separated by a backslash.
        /// </summary>
        public string FullyQualifiedName
        {
            get { return Group == null ? Name : Group.FullyQualifiedName + "\\" + Name; }
        }

        /// <summary>
        /// The group the job is in.
        /// </summary>
        public JobGroup Group
        {
            get { return JobDTO.Group == null ? null : new JobGroup(DataContext, JobDTO.Group); }
        }

        /// <summary>
        /// The queue the job runs in.
        /// </summary>
        public JobQueue JobQueue
        {
            get { return JobDTO.JobQueue == null ? null : new JobQueue(DataContext, JobDTO.JobQueue); }
        }

        /// <summary>
        /// The job's triggers.
        /// </summary>
        public TriggerCollection Triggers
        {
            get { return Fill(new TriggerCollection(), JobDTO.Triggers, dto => new ADTObject(DataContext, dto)); }
        }

        /// <summary>
        /// The job's steps.
        /// </summary>
        public JobStepCollection Steps
        {
            get { return Fill(new JobStepCollection(), JobDTO.Steps, dto => new JobStep(DataContext, dto)); }
        }

        /// <summary>
        /// The job's conditions.
        /// </summary>
        public ConditionCollection Conditions
        {
            get { return Fill(new ConditionCollection(), JobDTO.Conditions, dto => new ADTObject(DataContext, dto)); }
        }

        /// <summary>
        /// The agents the job runs on.
        /// </summary>
        public JobAgentJoinCollection RemoteAgents
        {
            get { return Fill(new JobAgentJoinCollection(), JobDTO.RemoteAgents, dto => new JobAgentJoin(DataContext, dto)); }
        }

        /// <summary>
        /// The job's responses.
        /// </summary>
        public ResponseCollection Responses
        {
            get { return Fill(new ResponseCollection(), JobDTO.Responses, dto => new ADTObject(DataContext, dto)); }
        }

        private static TCollection Fill<TCollection, TItem, TDTO>(TCollection collection, IEnumerable<TDTO> dtos, System.Func<TDTO, TItem> wrap)
            where TCollection : List<TItem>
        {
            collection.AddRange(dtos.Select(wrap));
            return collection;
        }
    }

    /// <summary>
    /// A group of jobs.
    /// </summary>
    public class JobGroup : ADTObject
    {
        internal JobGroup(DataContext dataContext, JobGroupDTO dto)
            : base(dataContext, dto)
        {
        }

        /// <summary>
        /// The group's name.
        /// </summary>
        public override string Name
        {
            get { return ((JobGroupDTO) DTO).Name; }
        }

        /// <summary>
        /// The names of the parent groups and of this group, separated by backslashes.
        /// </summary>
        public string FullyQualifiedName
        {
            get
            {
                JobGroupDTO parent = ((JobGroupDTO) DTO).ParentGroup;
                return parent == null ? Name : new JobGroup(DataContext, parent).FullyQualifiedName + "\\" + Name;
            }
        }
    }

    /// <summary>
    /// A queue jobs run in.
    /// </summary>
    public class JobQueue : ADTObject
    {
        internal JobQueue(DataContext dataContext, JobQueueDTO dto)
            : base(dataContext, dto)
        {
        }

        /// <summary>
        /// Whether the queue's jobs run on the controller.
        /// </summary>
        public bool RunOnController
        {
            get { return ((JobQueueDTO) DTO).RunOnController; }
        }
    }

    /// <summary>
    /// A step of a job.
    /// </summary>
    public class JobStep : ADTObject
    {
        internal JobStep(DataContext dataContext, JobStepDTO dto)
            : base(dataContext, dto)
        {
        }

        /// <summary>
        /// The step's position in the job.
        /// </summary>
        public int StepNumber
        {
            get { return ((JobStepDTO) DTO).StepNumber; }
        }
    }

    /// <summary>
    /// The tie between a job and an agent it runs on.
    /// </summary>
    public class JobAgentJoin : ADTObject
    {
        internal JobAgentJoin(DataContext dataContext, JobAgentJoinDTO dto)
            : base(dataContext, dto)
        {
        }

        /// <summary>
        /// The agent.
        /// </summary>
        public ADTObject Agent
        {
            get { return Wrap(DataContext, ((JobAgentJoinDTO) DTO).Agent); }
        }
    }
}
