using System;
using RenroTia.adTempus.Shared;
using RenroTia.adTempus.Shared.Notification;
using JetBrains.Annotations;

namespace RenroTia.adTempus.ApplicationIntegration
{
    //$BeginIgnoreXML
    /// <summary>
    /// Gives user scripts access to the host that runs them. All members are static
    /// and forward their calls to the host interface.
    /// </summary>
    public abstract class ScriptHostInterface
    {
        /// <summary>
        /// One static slot shared by every script in the process; the last call to SetHost wins for
        /// all callers.
        /// </summary>
        private static IApplicationIntegration host;

        /// <summary>
        /// Internal so only types in this assembly can derive from the class and expose its static
        /// members.
        /// </summary>
        internal ScriptHostInterface()
        {
        }

        /// <summary>
        /// Sets the host interface that all members of this class use.
        /// </summary>
        /// <param name="newHost"></param>
        internal static void SetHost(IApplicationIntegration newHost)
        {
            // No null check; until this runs, every member below throws NullReferenceException on
            // the null host.
            host = newHost;
        }

        /// <summary>
        /// Gets or sets the checkpoint of the job step that is currently running.
        /// </summary>
        [CanBeNull]
        public static string Checkpoint
        {
            get
            {
                // Every accessor in this class dereferences host directly, so all of them require
                // Initialize to have run first.
                return (host.Checkpoint);
            }
            set
            {
                host.Checkpoint = value;
            }
        }
        /// <summary>
        /// Gets the unique job instance identifier for the job step that is currently running.
        /// </summary>
        [CanBeNull]
        public static string JobInstanceID
        {
            get
            {
                return (host.JobInstanceID);
            }
        }
        /// <summary>
        /// Gets the unique job identifier for the job step that is currently running.
        /// </summary>
        [CanBeNull]
        public static string JobID
        {
            get
            {
                return host.JobID;
            }
        }
        /// <summary>
        /// Gets the unique job step identifier for the job step that is currently running.
        /// </summary>
        [CanBeNull]
        public static string StepID
        {
            get
            {
                return host.StepID;
            }
        }
        /// <summary>
        /// Gets the number of the job step that is currently running.
        /// </summary>
        public static int StepNumber
        {
            get
            {
                return host.StepNumber;
            }
        }

        /// <summary>
        /// Gets the collection of environment variables.
        /// </summary>
        [Obsolete("Use JobVariables instead")]
        public static IJobVariableDictionary Environment
        {
            get
            {
                return host.Environment;
            }
        }

        /// <summary>
        /// Gets the collection of job variables; identical to <see cref="JobVariables"/>.
        /// </summary>
        [Obsolete("Use JobVariables instead")]
        [NotNull]
        public static IJobVariableDictionary Parameters
        {
            // Forwards to JobVariables, not to host.Parameters, so both names always return the
            // same collection.
            get { return JobVariables; }
        }

        /// <summary>
        /// Gets the collection of job variables that can be used by this script.
        /// </summary>
        [NotNull]
        public static IJobVariableDictionary JobVariables
        {
            get
            {
                return host.JobVariables;
            }
        }
        /// <summary>
        /// Writes a message to the job history.
        /// </summary>
        /// <param name="messageType">The type of the message.</param>
        /// <param name="messageCode">Message code</param>
        /// <param name="message">Message text</param>
        /// <exception cref="ArgumentNullException">The message parameter was NULL</exception>
        public static void LogMessage(MessageTypeEnum messageType, int messageCode, [NotNull] string message)
        {
            // Checked here so a null message fails with ArgumentNullException before the host is
            // reached.
            if (message == null) { throw new ArgumentNullException("message"); }

            host.LogMessage(messageType, messageCode, message);
        }

        /// <summary>
        /// Captures the specified file.
        /// </summary>
        /// <param name="fileName">Filename to capture</param>
        /// <param name="newFileName">The name to display for the captured file.</param>
        /// <exception cref="ArgumentNullException"><paramref name="fileName"/>  was null</exception>
        public static void CaptureFile([NotNull] string fileName, string newFileName = "")
        {
            if (fileName == null) { throw new ArgumentNullException("fileName"); }
            // A null original path is passed, so this overload never sets the original path;
            // newFileName defaults to empty rather than null.
            host.CaptureFile(fileName, null, newFileName);
        }

        /// <summary>
        /// Captures the specified file contents, which are passed as a byte array.
        /// </summary>
        /// <param name="fileContents">Contents of the file.</param>
        /// <param name="fileName">Filename without any path information.</param>
        /// <param name="fileDate">Date that the item was created / last updated.</param>
        /// <param name="originalPath">If not empty, this value is used as the "original path" of the captured file.</param>
        /// <exception cref="ArgumentNullException">One of the arguments was NULL</exception>
        public static void CaptureFile([NotNull] byte[] fileContents, [NotNull] string fileName, DateTime fileDate,
            string originalPath = "")
        {
            if (fileContents == null) { throw new ArgumentNullException("fileContents"); }
            if (fileName == null) { throw new ArgumentNullException("fileName"); }
            // Always passes false for treatAsCapturedConsole, so data captured through this
            // overload is never treated as console output.
            host.CaptureFileData(fileContents, fileName, originalPath, fileDate, false);
        }

        /// <summary>
        /// Captures the specified file.
        /// </summary>
        /// <param name="fileName">Filename to capture</param>
        /// <param name="originalPath">If not empty, this value is used as the "original path" of the captured file.</param>
        /// <param name="displayName">The name that is displayed for the captured file.</param>
        /// <exception cref="ArgumentNullException">fileName was null</exception>
        public static void CaptureFile([NotNull] string fileName, [CanBeNull] string originalPath, [CanBeNull] string displayName)
        {
            if (fileName == null) { throw new ArgumentNullException("fileName"); }
            // Unlike the two-argument overload, originalPath and displayName pass to the host
            // unchanged, null included.
            host.CaptureFile(fileName, originalPath, displayName);
        }

        /// <summary>
        /// Replaces all variable tokens contained in the specified string with their corresponding values.
        /// </summary>
        /// <param name="source">The string in which to replace the tokens.</param>
        /// <returns>The string <paramref name="source"/> with the variable tokens replaced.</returns>
        public static string ReplaceVariableTokens([CanBeNull] string source)
        {
            // Null is passed through without a check; the result for null depends on the host.
            return host.ReplaceVariableTokens(source);
        }

        /// <summary>
        /// Sends a notification message.
        /// </summary>
        /// <exception cref="ArgumentNullException">The <paramref name="message"/> parameter was NULL</exception>
        public static void SendNotificationMessage([NotNull] NotificationMessage message)
        {
            if (message == null) { throw new ArgumentNullException("message"); }

            host.SendNotificationMessage(message);
        }

        /// <summary>
        /// Yields control to the host for the specified time.
        /// </summary>
        /// <param name="timeoutMS">The number of milliseconds to wait.</param>
        /// <returns>The value returned by the host.</returns>
        public static bool Sleep(int timeoutMS)
        {
            // The returned flag comes from the host unchanged; this wrapper does not interpret it.
            return host.Sleep(timeoutMS);
        }

        /// <summary>
        /// Saves the given key and value in the execution history of the step.
        /// </summary>
        /// <param name="key">The key of the value.</param>
        /// <param name="value">The value associated with the key.</param>
        /// <exception cref="ArgumentNullException">The key parameter was passed null</exception>
        public static void SetAdditionalResult([NotNull] string key, [CanBeNull] string value)
        {
            // Only the key is checked; a null value is forwarded to the host.
            if (key == null) { throw new ArgumentNullException("key"); }
            host.SetAdditionalResult(key, value);
        }

        /// <summary>
        /// Executes the on-demand responses registered for the given event tag.
        /// </summary>
        /// <param name="eventTag">The user defined event tag to fire the associated actions.</param>
        /// <param name="parms">The optional parameters for the responses.</param>
        /// <exception cref="ArgumentNullException">The <paramref name="eventTag"/> argument is null.</exception>
        public static void ExecuteOnDemandResponses([NotNull] string eventTag, [CanBeNull] ResponseParameters parms)
        {
            if (eventTag == null) { throw new ArgumentNullException("eventTag"); }
            host.ExecuteOnDemandResponses(eventTag, parms);
        }

        /// <summary>
        /// Executes the on-demand responses registered for the given event tag.
        /// </summary>
        /// <param name="eventTag">The user defined event tag to fire the associated actions.</param>
        /// <exception cref="ArgumentNullException">The <paramref name="eventTag"/> argument is null.</exception>
        public static void ExecuteOnDemandResponses([NotNull] string eventTag)
        {
            // Duplicates the check in the two-argument overload so the exception is raised from
            // this method.
            if (eventTag == null)
            {
                throw new ArgumentNullException("eventTag");
            }

            // Calls the local overload with null parameters rather than the host's one-argument
            // overload.
            ExecuteOnDemandResponses(eventTag, null);
        }

        /// <summary>
        /// Sets the outcome of the current job step.
        /// </summary>
        /// <param name="outcome">The outcome to set.</param>
        /// <param name="message">The optional message to associate with the given outcome.</param>
        public static void SetStepOutcome(ExecutionOutcome outcome, string message = null)
        {
            // No argument checks; a null message is the default and is forwarded as is.
            host.SetStepOutcome(outcome, message);
        }

        /// <summary>
        /// Sets the outcome of the current job.
        /// </summary>
        /// <param name="outcome">The outcome to set.</param>
        /// <param name="message">The optional message to associate with the given outcome.</param>
        public static void SetJobOutcome(ExecutionOutcome outcome, string message = null)
        {
            host.SetJobOutcome(outcome, message);
        }
        //$EndIgnoreXML
    }
}
