// A stand-in for the scheduler's script runner/host: the in-memory context of one running job step.
// It implements the host interface that user scripts reach through ScriptHostInterface (adTempus.X)
// and the execution context handed to custom-task plug-ins. Job variables live in a real
// JobVariableDictionary; everything else a script reports is recorded as given for the caller to read.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Threading;
using RenroTia.adTempus.ApplicationIntegration;
using RenroTia.adTempus.ApplicationIntegration.Extensibility;
using RenroTia.adTempus.EntityCore;
using RenroTia.adTempus.Shared;
using RenroTia.adTempus.Shared.Extensibility;
using RenroTia.adTempus.Shared.Notification;

namespace ScriptHost
{
    /// <summary>
    /// The in-memory context of one job step, serving user scripts and custom-task plug-ins.
    /// </summary>
    public class ScriptJobContext : IApplicationIntegration, ITaskExecutionContext
    {
        /// <summary>
        /// The additional-result key under which a condition script reports its status.
        /// </summary>
        public const string ConditionStatusKey = "ConditionStatusAdditionalInformation";

        private readonly JobVariableDictionary variables = new JobVariableDictionary(new DTOCollection<JobVariableDTO>());
        private readonly ManualResetEvent terminateRequested = new ManualResetEvent(false);

        /// <summary>
        /// Creates the context of a job step with the given identity.
        /// </summary>
        public ScriptJobContext(string jobID, string jobInstanceID, string stepID, int stepNumber)
        {
            JobID = jobID;
            JobInstanceID = jobInstanceID;
            StepID = stepID;
            StepNumber = stepNumber;
            ServerProperties = new ServerProperties();
            Messages = new List<LoggedMessage>();
            CapturedFiles = new List<CapturedFile>();
            Notifications = new List<NotificationMessage>();
            AdditionalResults = new List<KeyValuePair<string, string>>();
            OnDemandRequests = new List<KeyValuePair<string, ResponseParameters>>();
        }

        /// <summary>
        /// Runs a user script as the runner does: initializes it with the host and its parameters, runs it
        /// and keeps its result.
        /// </summary>
        /// <param name="script">The script to run.</param>
        /// <param name="parameters">The parameters object of the script's type.</param>
        /// <returns>The result of the script.</returns>
        public object RunScript(UserScriptBase script, IScriptParameters parameters)
        {
            script.Initialize(this, parameters);
            Result = script.Run();
            return Result;
        }

        /// <summary>
        /// Executes a custom task through its plug-in, with this context, and keeps its return value.
        /// </summary>
        /// <param name="executor">The plug-in that executes the task type.</param>
        /// <param name="taskSettings">The settings of the task.</param>
        /// <returns>The flag returned by the plug-in.</returns>
        public bool ExecuteTask(ICustomTaskExecutor executor, ICustomObjectSettings taskSettings)
        {
            object returnValue;
            bool succeeded = executor.Execute(taskSettings, this, out returnValue);
            Result = returnValue;
            return succeeded;
        }

        /// <summary>
        /// Asks the job to stop: pending and later sleeps end at once and answer false.
        /// </summary>
        public void RequestTermination()
        {
            terminateRequested.Set();
        }

        /// <summary>
        /// Gets the messages written to the job history, in order.
        /// </summary>
        public List<LoggedMessage> Messages { get; private set; }

        /// <summary>
        /// Gets the files and file data captured, in order.
        /// </summary>
        public List<CapturedFile> CapturedFiles { get; private set; }

        /// <summary>
        /// Gets the notification messages sent, in order.
        /// </summary>
        public List<NotificationMessage> Notifications { get; private set; }

        /// <summary>
        /// Gets the additional results saved, in order.
        /// </summary>
        public List<KeyValuePair<string, string>> AdditionalResults { get; private set; }

        /// <summary>
        /// Gets the on-demand response requests (event tag and parameters), in order.
        /// </summary>
        public List<KeyValuePair<string, ResponseParameters>> OnDemandRequests { get; private set; }

        /// <summary>
        /// Gets the status last reported by a condition script (the last additional result under
        /// <see cref="ConditionStatusKey"/>), or null.
        /// </summary>
        public string ConditionStatus
        {
            get { return AdditionalResults.LastOrDefault(result => result.Key == ConditionStatusKey).Value; }
        }

        /// <summary>
        /// Gets the outcome last set for the step, or null.
        /// </summary>
        public ExecutionOutcome? StepOutcome { get; private set; }

        /// <summary>
        /// Gets the message given with the step outcome.
        /// </summary>
        public string StepOutcomeMessage { get; private set; }

        /// <summary>
        /// Gets the outcome last set for the job, or null.
        /// </summary>
        public ExecutionOutcome? JobOutcome { get; private set; }

        /// <summary>
        /// Gets the message given with the job outcome.
        /// </summary>
        public string JobOutcomeMessage { get; private set; }

        /// <summary>
        /// Gets the properties of the server the step runs on.
        /// </summary>
        public ServerProperties ServerProperties { get; private set; }

        IServerProperties IExecutionContext.ServerProperties
        {
            get { return ServerProperties; }
        }

        /// <summary>
        /// Gets or sets the checkpoint of the step.
        /// </summary>
        public string Checkpoint { get; set; }

        /// <summary>
        /// Gets the job instance identifier.
        /// </summary>
        public string JobInstanceID { get; private set; }

        /// <summary>
        /// Gets the job identifier.
        /// </summary>
        public string JobID { get; private set; }

        /// <summary>
        /// Gets the step identifier.
        /// </summary>
        public string StepID { get; private set; }

        /// <summary>
        /// Gets the step number.
        /// </summary>
        public int StepNumber { get; private set; }

        /// <summary>
        /// Gets the job variables.
        /// </summary>
        public IJobVariableDictionary JobVariables
        {
            get { return variables; }
        }

        /// <summary>
        /// Gets the job variables (the older name).
        /// </summary>
        public IJobVariableDictionary Parameters
        {
            get { return variables; }
        }

        /// <summary>
        /// Gets the variables a step sees as its environment: here the job variables.
        /// </summary>
        public IJobVariableDictionary Environment
        {
            get { return variables; }
        }

        /// <summary>
        /// Gets a value indicating whether the job has been asked to stop.
        /// </summary>
        public bool ShouldTerminate
        {
            get { return terminateRequested.WaitOne(0); }
        }

        /// <summary>
        /// Gets or sets the result of the script or task last run.
        /// </summary>
        public object Result { get; set; }

        /// <summary>
        /// Records a message written to the job history.
        /// </summary>
        public void LogMessage(MessageTypeEnum messageType, int messageCode, string message)
        {
            Messages.Add(new LoggedMessage(messageType, messageCode, message));
        }

        /// <summary>
        /// Records captured file data.
        /// </summary>
        public void CaptureFileData(byte[] fileContents, string fileName, string originalPath, DateTime fileDate, bool treatAsCapturedConsole = false)
        {
            CapturedFiles.Add(new CapturedFile(fileName, originalPath, null, fileContents, fileDate, treatAsCapturedConsole));
        }

        /// <summary>
        /// Records a captured file.
        /// </summary>
        public void CaptureFile(string fileName, string originalPath, string displayName)
        {
            CapturedFiles.Add(new CapturedFile(fileName, originalPath, displayName, null, null, false));
        }

        /// <summary>
        /// Replaces the %variable% tokens of the text with the values of the job variables.
        /// </summary>
        public string ReplaceVariableTokens(string sourceString)
        {
            if (sourceString == null)
            {
                return null;
            }
            bool changesMade;
            return JobVariableHelper.ExpandTokens(new StringBuilder(sourceString), variables, out changesMade).ToString();
        }

        /// <summary>
        /// Records a notification message.
        /// </summary>
        public void SendNotificationMessage(NotificationMessage message)
        {
            Notifications.Add(message);
        }

        /// <summary>
        /// Waits the given time, or until the job is asked to stop.
        /// </summary>
        /// <returns>True if the job may go on; false if it has been asked to stop.</returns>
        public bool Sleep(int timeoutMS)
        {
            return !terminateRequested.WaitOne(timeoutMS);
        }

        /// <summary>
        /// Waits the given time, or until the job is asked to stop.
        /// </summary>
        /// <returns>True if the job may go on; false if it has been asked to stop.</returns>
        public bool Sleep(TimeSpan timeout)
        {
            return !terminateRequested.WaitOne(timeout);
        }

        /// <summary>
        /// Records an additional result.
        /// </summary>
        public void SetAdditionalResult(string key, string value)
        {
            AdditionalResults.Add(new KeyValuePair<string, string>(key, value));
        }

        /// <summary>
        /// Records a request to run the on-demand responses of an event tag.
        /// </summary>
        public void ExecuteOnDemandResponses(string eventTag, ResponseParameters parms)
        {
            OnDemandRequests.Add(new KeyValuePair<string, ResponseParameters>(eventTag, parms));
        }

        /// <summary>
        /// Records a request to run the on-demand responses of an event tag, without parameters.
        /// </summary>
        public void ExecuteOnDemandResponses(string eventTag)
        {
            ExecuteOnDemandResponses(eventTag, null);
        }

        /// <summary>
        /// Records the outcome set for the step.
        /// </summary>
        public void SetStepOutcome(ExecutionOutcome outcome, string message = null)
        {
            StepOutcome = outcome;
            StepOutcomeMessage = message;
        }

        /// <summary>
        /// Records the outcome set for the job.
        /// </summary>
        public void SetJobOutcome(ExecutionOutcome outcome, string message = null)
        {
            JobOutcome = outcome;
            JobOutcomeMessage = message;
        }
    }
}
