/*
 * Captures a Task Scheduler task's name, folder and folder-qualified path once, at construction,
 * so callers get plain strings without the library's Task type.
 */
using Microsoft.Win32.TaskScheduler;
using System;
using System.Linq;
using System.Text;

namespace RenroTia.adTempus.Importers.WindowsTaskScheduler
{
    /// <summary>
    /// This class simply wraps system Task type, so as not to expose this implementation to the outer world
    /// </summary>
    public sealed class ScheduledTask
    {
        public string Name { get; private set; }

        public string FolderName { get; private set; }

        public string FullName { get; private set; }

        internal ScheduledTask(Task task)
        {
            Name = task.Name;
            FolderName = task.Folder.ToString();
            // The values are read once here, so later changes to the underlying task are not
            // reflected.
            FullName = task.FullyQualifiedName();
        }

        public override string ToString() { return FullName; }
    }

    internal static class TaskExtensions
    {
        public static string FullyQualifiedName(this Task winTask)
        {
            var sb = new StringBuilder();

            // Leading backslashes are stripped, so a folder string "\Sub" with task "Job" gives
            // "Sub\Job", while "\" gives "\Job".
            sb.Append(winTask.Folder.ToString().TrimStart('\\'));
            sb.Append("\\");
            sb.Append(winTask.Name);

            return sb.ToString();
        }
    }
}
