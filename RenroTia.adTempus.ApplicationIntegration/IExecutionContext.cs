using System;
using RenroTia.adTempus.Shared.Notification;
using RenroTia.adTempus.Shared;
namespace RenroTia.adTempus.ApplicationIntegration
{
    /// <summary>
    /// Contains the members that are used to interface with the execution context of a job task.
    /// </summary>
    public interface IExecutionContext
    {
        /// <summary>
        /// Gets the properties of the server on which the current job is running.
        /// </summary>
        IServerProperties ServerProperties { get; }
        /// <summary>
        /// Mirrors the host interface for tasks, with server properties added.
        /// </summary>
        string Checkpoint { get; set; }
        string JobInstanceID { get; }
        string JobID { get; }
        string StepID { get; }
        int StepNumber { get; }
        IJobVariableDictionary JobVariables { get; }
        void LogMessage(MessageTypeEnum messageType, int messageCode, string message);
        void CaptureFileData(byte[] fileContents, string fileName, string originalPath, DateTime fileDate, bool treatAsCapturedConsole = false);
        void CaptureFile(string fileName, string originalPath, string displayName);
        string ReplaceVariableTokens(string sourceString);
        void SendNotificationMessage(NotificationMessage message);
        bool Sleep(int timeoutMS);
        /// <summary>
        /// Both Sleep overloads report the host's own result flag.
        /// </summary>
        bool Sleep(TimeSpan timeout);
        /// <summary>
        /// Long-running work should poll this flag and stop when it becomes true.
        /// </summary>
        bool ShouldTerminate { get; }
        void SetAdditionalResult(string key, string value);
    }
}
