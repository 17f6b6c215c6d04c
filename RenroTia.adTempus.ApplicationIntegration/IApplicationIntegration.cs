using System;
using RenroTia.adTempus.Shared;
using RenroTia.adTempus.Shared.Notification;
using System.Runtime.InteropServices;

namespace RenroTia.adTempus.ApplicationIntegration
{
    /// <summary>
    /// Types of messages that can be written to the job history.
    /// </summary>
    [Guid("4D236E86-EB01-4FA0-AE49-CDEC0646782E")]
    [ComVisible(true)]
    public enum MessageTypeEnum
    {
        /// <summary>
        /// Informational message
        /// </summary>
        Informational = 0x01,
        
        /// <summary>
        /// Warning message
        /// </summary>
        Warning = 0x02,
        /// <summary>
        /// Error message
        /// </summary>
        Error = 0x08,
        /// <summary>
        /// Fatal error message
        /// </summary>
        Fatal = 0x10,
        /// <summary>
        /// Debug message information.
        /// </summary>
        Debug = 0x20
    }
    /// <summary>
    /// Interface to the host process that runs the user script.
    /// </summary>
    /// <remarks>
    /// User scripts should use the members of <see cref="ApplicationIntegration.ScriptHostInterface"/> instead of
    /// calling this interface directly.
    /// </remarks>
    [ComVisible(true)]
    [Guid("26EF214F-8290-4B4F-948B-A1E832689A9B")]
    public interface IApplicationIntegration
    {
        /// <summary>
        /// Gets or sets the checkpoint of the job step that is currently running.
        /// </summary>
        string Checkpoint { get; set; }
        /// <summary>
        /// Gets the unique job instance identifier for the job step that is currently running.
        /// </summary>
        string JobInstanceID { get; }
        /// <summary>
        /// Gets the unique job identifier for the job step that is currently running.
        /// </summary>
        string JobID { get; }
        /// <summary>
        /// Gets the unique job step identifier for the job step that is currently running.
        /// </summary>
        string StepID { get; }
        /// <summary>
        /// Gets the number of the job step that is currently running.
        /// </summary>
        int StepNumber { get; }
        /// <summary>
        /// Gets the collection of job variables.
        /// </summary>
        IJobVariableDictionary JobVariables { get; }
        /// <summary>
        /// Gets the collection of job variables.
        /// </summary>
        [Obsolete("This property is provided for backward compatibility only. It is identical to the JobVariables property")]
        IJobVariableDictionary Parameters { get; }
        /// <summary>
        /// Gets the collection of environment variables.
        /// </summary>
        IJobVariableDictionary Environment { get; }
        /// <summary>
        /// Writes a message to the job history.
        /// </summary>
        /// <param name="messageType">The type of the message.</param>
        /// <param name="messageCode">Message code</param>
        /// <param name="message">Message text</param>
        void LogMessage(MessageTypeEnum messageType, int messageCode, string message);
        /// <summary>
        /// Captures the specified file contents, which are passed as a byte array.
        /// </summary>
        /// <param name="fileContents">Contents of the file.</param>
        /// <param name="fileName">Filename without any path information.</param>
        /// <param name="originalPath">If not empty, this value is used as the "original path" of the captured file.</param>
        /// <param name="fileDate">Date that the item was created / last updated.</param>
        /// <param name="treatAsCapturedConsole">Indicates that the <paramref name="fileContents"/> should be handled
        /// as console output.</param>
        void CaptureFileData(
            byte[] fileContents,
            string fileName,
            string originalPath,
            DateTime fileDate,
            bool treatAsCapturedConsole = false);
        /// <summary>
        /// Captures the specified file.
        /// </summary>
        /// <param name="fileName">Filename to capture</param>
        /// <param name="originalPath">If not empty, this value is used as the "original path" of the captured file.</param>
        /// <param name="displayName">The name that is displayed for the captured file.</param>
        void CaptureFile(string fileName, string originalPath, string displayName);
        /// <summary>
        /// Replaces all variable tokens contained in the specified string with their corresponding values.
        /// </summary>
        /// <param name="sourceString">The string in which to replace the tokens.</param>
        /// <returns>The string <paramref name="sourceString"/> with the variable tokens replaced.</returns>
        string ReplaceVariableTokens(string sourceString);
        /// <summary>
        /// Sends a notification message.
        /// </summary>
        void SendNotificationMessage(NotificationMessage message);
        /// <summary>
        /// Yields control to the host for the specified number of milliseconds.
        /// </summary>
        /// <param name="timeoutMS">The number of milliseconds to wait.</param>
        bool Sleep(int timeoutMS);
        //$BeginIgnoreXML
        bool Sleep(TimeSpan timeout);
        /// <summary>
        /// Gets a value indicating whether the script should terminate.
        /// </summary>
        //$EndIgnoreXML
        bool ShouldTerminate { get; }
        /// <summary>
        /// Gets or sets the result value of the script.
        /// </summary>
        object Result { get; set; }
        /// <summary>
        /// Saves the given key and value in the execution history of the step.
        /// </summary>
        /// <param name="key">The key of the value.</param>
        /// <param name="value">The value associated with the key.</param>
        void SetAdditionalResult(string key, string value);

        /// <summary>
        /// Executes the on-demand responses registered for the given event tag.
        /// </summary>
        /// <param name="eventTag">The user defined event tag to fire the associated actions.</param>
        /// <param name="parms">The optional parameters for the responses.</param>
        void ExecuteOnDemandResponses(string eventTag, ResponseParameters parms);

        /// <summary>
        /// Executes the on-demand responses registered for the given event tag.
        /// </summary>
        /// <param name="eventTag">The user defined event tag to fire the associated actions.</param>
        [ComVisible(false)]
        void ExecuteOnDemandResponses(string eventTag);

        /// <summary>
        /// Sets the outcome of the current job step.
        /// </summary>
        /// <param name="outcome">The outcome to set.</param>
        /// <param name="message">The optional message to associate with the given outcome.</param>
        void SetStepOutcome(ExecutionOutcome outcome, string message = null);

        /// <summary>
        /// Sets the outcome of the current job.
        /// </summary>
        /// <param name="outcome">The outcome to set.</param>
        /// <param name="message">The optional message to associate with the given outcome.</param>
        void SetJobOutcome(ExecutionOutcome outcome, string message = null);

    }
}
