using System;
using System.Collections.Generic;
using System.Linq;
using RenroTia.adTempus.EntityCore;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.Client
{
    /// <summary>
    /// One run of a job, with its steps.
    /// </summary>
    public class ExecutionHistoryItem : ADTObject
    {
        internal ExecutionHistoryItem(DataContext dataContext, ExecutionHistoryItemDTO dto)
            : base(dataContext, dto)
        {
        }

        private ExecutionHistoryItemDTO ItemDTO
        {
            get { return (ExecutionHistoryItemDTO) DTO; }
        }

        /// <summary>
        /// The job that ran.
        /// </summary>
        public Job Job
        {
            get { return ItemDTO.Job == null ? null : new Job(DataContext, ItemDTO.Job); }
        }

        /// <summary>
        /// The number of the run within its job.
        /// </summary>
        public int InstanceID
        {
            get { return ItemDTO.InstanceID; }
        }

        /// <summary>
        /// The state the run ended in (or is in).
        /// </summary>
        public JobState Status
        {
            get { return ItemDTO.Status; }
        }

        /// <summary>
        /// The name of <see cref="Status"/>.
        /// </summary>
        public string StatusDescription
        {
            get { return Status.ToString(); }
        }

        /// <summary>
        /// When the run started, in the server's time zone.
        /// </summary>
        public DateTime? ExecutionStart
        {
            get { return ItemDTO.ExecutionStart?.DateTime; }
        }

        /// <summary>
        /// When the run finished, in the server's time zone.
        /// </summary>
        public DateTime? ExecutionFinish
        {
            get { return ItemDTO.ExecutionFinish?.DateTime; }
        }

        /// <summary>
        /// Whole seconds from start to finish; 0 while either is unknown.
        /// </summary>
        public int ElapsedTime
        {
            get { return ExecutionHistoryStep.Seconds(ItemDTO.ExecutionStart, ItemDTO.ExecutionFinish); }
        }

        /// <summary>
        /// The computer the job ran on.
        /// </summary>
        public string ComputerName
        {
            get { return ItemDTO.ComputerName; }
        }

        /// <summary>
        /// Processor time spent in user mode.
        /// </summary>
        public int? UserModeTime
        {
            get { return ItemDTO.UserModeTime; }
        }

        /// <summary>
        /// Processor time spent in kernel mode.
        /// </summary>
        public int? KernelModeTime
        {
            get { return ItemDTO.KernelModeTime; }
        }

        /// <summary>
        /// The steps of the run.
        /// </summary>
        public List<ExecutionHistoryStep> Steps
        {
            get { return ItemDTO.Steps.Select(dto => new ExecutionHistoryStep(DataContext, dto)).ToList(); }
        }
    }

    /// <summary>
    /// One step of a run of a job.
    /// </summary>
    public class ExecutionHistoryStep : ADTObject
    {
        internal ExecutionHistoryStep(DataContext dataContext, ExecutionHistoryStepDTO dto)
            : base(dataContext, dto)
        {
        }

        private ExecutionHistoryStepDTO StepDTO
        {
            get { return (ExecutionHistoryStepDTO) DTO; }
        }

        /// <summary>
        /// The number of the step that ran.
        /// </summary>
        public int? StepNumber
        {
            get { return StepDTO.StepNumber; }
        }

        /// <summary>
        /// The name of the state the step ended in (or is in).
        /// </summary>
        public string StatusDescription
        {
            get { return StepDTO.Status.ToString(); }
        }

        /// <summary>
        /// When the step started, in the server's time zone.
        /// </summary>
        public DateTime? ExecutionStart
        {
            get { return StepDTO.ExecutionStart?.DateTime; }
        }

        /// <summary>
        /// When the step finished, in the server's time zone.
        /// </summary>
        public DateTime? ExecutionFinish
        {
            get { return StepDTO.ExecutionFinish?.DateTime; }
        }

        /// <summary>
        /// Whole seconds from start to finish; 0 while either is unknown.
        /// </summary>
        public int ElapsedTime
        {
            get { return Seconds(StepDTO.ExecutionStart, StepDTO.ExecutionFinish); }
        }

        /// <summary>
        /// Processor time spent in user mode.
        /// </summary>
        public int? UserModeTime
        {
            get { return StepDTO.UserModeTime; }
        }

        /// <summary>
        /// Processor time spent in kernel mode.
        /// </summary>
        public int? KernelModeTime
        {
            get { return StepDTO.KernelModeTime; }
        }

        internal static int Seconds(DateTimeOffset? start, DateTimeOffset? finish)
        {
            return start.HasValue && finish.HasValue ? (int) (finish.Value - start.Value).TotalSeconds : 0;
        }
    }
}
