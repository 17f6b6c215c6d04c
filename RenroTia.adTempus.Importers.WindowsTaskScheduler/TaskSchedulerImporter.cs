using System;
using Microsoft.Win32.TaskScheduler;
using RenroTia.adTempus.Client;

namespace RenroTia.adTempus.Importers.WindowsTaskScheduler
{
    /// <summary>
    /// Imports the tasks of Windows' Task Scheduler as jobs of a scheduler.
    /// </summary>
    public sealed class TaskSchedulerImporter
    {
        private readonly Scheduler scheduler;

        /// <summary>
        /// An importer that creates its jobs through the given scheduler.
        /// </summary>
        public TaskSchedulerImporter(Scheduler scheduler)
        {
            this.scheduler = scheduler;
        }

        /// <summary>
        /// Raised for each task once its job has been created.
        /// </summary>
        public event EventHandler<ImportEventArgs> ScheduleImported;

        /// <summary>
        /// Creates a job named after each task in the folders of the task service.
        /// </summary>
        public void Import(TaskService taskService)
        {
            Import(taskService.RootFolder);
        }

        private void Import(TaskFolder folder)
        {
            foreach (Task task in folder.Tasks)
            {
                ScheduleImported?.Invoke(this, new ImportEventArgs { Task = new ScheduledTask(task), Job = scheduler.CreateJob(task.Name) });
            }
            foreach (TaskFolder subFolder in folder.SubFolders)
                Import(subFolder);
        }
    }
}
