/*
 * Exercises the script interface through ScriptJobContext, which runs a script with its parameters
 * and returns whatever the script's Run returned. Calls a script makes on the static adTempus
 * members are recorded on that context's public properties and collections, which the tests then
 * read. xUnit builds a new class instance, and so a new context, for each test, and runs the tests
 * of one class one after another. Small nested classes supply script bodies, a condition, typed
 * scripts and a custom task; the typed scripts return their Parameters so a test can check which
 * object reached them.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using RenroTia.adTempus.ApplicationIntegration;
using RenroTia.adTempus.ApplicationIntegration.Extensibility;
using RenroTia.adTempus.ApplicationIntegration.Internal;
using RenroTia.adTempus.Shared;
using RenroTia.adTempus.Shared.Extensibility;
using RenroTia.adTempus.Shared.Notification;
using ScriptHost;
using Xunit;

namespace ApplicationIntegrationTests
{
    /// <summary>
    /// User scripts run through the script host stand-in as the runner runs them: Initialize, then Run.
    /// One class, so the tests share the static host one at a time.
    /// </summary>
    public class ScriptHostInterfaceTests
    {
        /// <summary>
        /// Wraps a lambda as the script's Run, so each test writes its script body inline.
        /// </summary>
        private class Script : UserScriptBase
        {
            private readonly Func<object> body;
            public Script(Func<object> body) { this.body = body; }
            public override object Run() { return body(); }
        }

        private class Condition : ConditionScriptBase
        {
            /// <summary>
            /// Reports a status text through the base class and returns false as the result.
            /// </summary>
            public override object Run() { SetConditionStatus("2 of 3 files found"); return false; }
        }

        /// <summary>
        /// Each typed script returns its Parameters object unchanged, which
        /// TypedScriptReceivesItsParameters compares by reference.
        /// </summary>
        private class ComputerMonitor : ComputerMonitorScriptBase { public override object Run() { return Parameters; } }
        private class DatabaseTask : DatabaseTaskScriptBase { public override object Run() { return Parameters; } }
        private class EmailProcessing : EmailProcessingScriptBase { public override object Run() { return Parameters; } }
        private class EventLogMonitor : EventLogMonitorScriptBase { public override object Run() { return Parameters; } }
        private class FileCondition : FileConditionScriptBase { public override object Run() { return Parameters; } }
        private class FileTrigger : FileTriggerScriptBase { public override object Run() { return Parameters; } }
        private class ProcessTrigger : ProcessTriggerScriptBase { public override object Run() { return Parameters; } }
        private class ResponseAction : ResponseActionScriptBase { public override object Run() { return Parameters; } }
        private class ResponseEvent : ResponseEventScriptBase { public override object Run() { return Parameters; } }
        private class SuccessRule : SuccessRuleScriptBase { public override object Run() { return Parameters; } }
        private class WMITrigger : WMITriggerScriptBase { public override object Run() { return Parameters; } }

        private class Settings : ICustomObjectSettings
        {
            public string Pattern;
        }

        private class Executor : ICustomTaskExecutor
        {
            /// <summary>
            /// Expands the Pattern tokens against the job variables, and logs the host computer
            /// name as the message text.
            /// </summary>
            public bool Execute(ICustomObjectSettings taskDefinition, ITaskExecutionContext context, out object returnvalue)
            {
                returnvalue = context.ReplaceVariableTokens(((Settings)taskDefinition).Pattern);
                context.LogMessage(MessageTypeEnum.Informational, 1, context.ServerProperties.HostComputer);
                return true;
            }
        }

        /// <summary>
        /// These values come back through the adTempus members JobID, JobInstanceID, StepID and
        /// StepNumber, as IdentityComesFromTheRunningStep checks.
        /// </summary>
        private readonly ScriptJobContext context = new ScriptJobContext("job-7", "42", "step-3", 3);

        private object Run(Func<object> body)
        {
            // Each run gets a new, empty ScriptParameters.
            return context.RunScript(new Script(body), new ScriptParameters());
        }

        [Fact]
        public void LogMessageIsWrittenToTheJobHistory()
        {
            // A single call must give exactly one message, with its type, code and text as passed.
            Run(() => { adTempus.LogMessage(MessageTypeEnum.Warning, 12, "disk low"); return null; });
            LoggedMessage message = context.Messages.Single();
            Assert.Equal(MessageTypeEnum.Warning, message.MessageType);
            Assert.Equal(12, message.MessageCode);
            Assert.Equal("disk low", message.Text);
        }

        [Fact]
        public void CheckpointIsReadAndSet()
        {
            context.Checkpoint = "row 100";
            // The script reads the old checkpoint and returns it, then sets a new one. The new
            // value must be visible on the context after the run.
            Assert.Equal("row 100", Run(() => { string old = adTempus.Checkpoint; adTempus.Checkpoint = "row 200"; return old; }));
            Assert.Equal("row 200", context.Checkpoint);
        }

        [Fact]
        public void IdentityComesFromTheRunningStep()
        {
            Assert.Equal("job-7 42 step-3 3", Run(() => adTempus.JobID + " " + adTempus.JobInstanceID + " " + adTempus.StepID + " " + adTempus.StepNumber));
        }

        [Fact]
        public void JobVariablesAreSharedUnderEveryName()
        {
            context.JobVariables["Folder"] = "/data";
            // Target is stored with a token. Parameters["Target"] reads it expanded to
            // "/data/out", and Environment["FOLDER"] finds Folder despite the different case.
            object read = Run(() => { adTempus.JobVariables["Target"] = "%Folder%/out"; return adTempus.Parameters["Target"] + " " + adTempus.Environment["FOLDER"]; });
            Assert.Equal("/data/out /data", read);
            // The stored value keeps its raw token, so expansion happens only when the value is
            // read.
            Assert.Equal("%Folder%/out", context.JobVariables.GetVariable("Target").Value);
        }

        [Fact]
        public void TokensAreReplacedWithVariableValues()
        {
            context.JobVariables["Name"] = "sales";
            // %name% matches the variable Name regardless of case, and a token with no variable is
            // left as written.
            Assert.Equal("report-sales-%Unknown%", Run(() => adTempus.ReplaceVariableTokens("report-%name%-%Unknown%")));
        }

        [Fact]
        public void FilesAndFileDataAreCaptured()
        {
            var date = new DateTime(2024, 5, 1);
            Run(() =>
            {
                // Three call forms are used. A path alone gives a null OriginalPath and an empty
                // DisplayName; bytes with a name give an empty OriginalPath with the contents and
                // date; path, original path and display name keep all three.
                adTempus.CaptureFile("/tmp/a.log");
                adTempus.CaptureFile(Encoding.UTF8.GetBytes("done"), "b.txt", date);
                adTempus.CaptureFile("/tmp/c.csv", "/orig/c.csv", "Results");
                return null;
            });
            // Files are kept in the order they were captured.
            CapturedFile[] files = context.CapturedFiles.ToArray();
            Assert.Equal(new[] { "/tmp/a.log", "b.txt", "/tmp/c.csv" }, files.Select(f => f.FileName));
            Assert.Equal(new[] { null, "", "/orig/c.csv" }, files.Select(f => f.OriginalPath));
            Assert.Equal("", files[0].DisplayName);
            Assert.Equal("done", Encoding.UTF8.GetString(files[1].Contents));
            Assert.Equal(date, files[1].FileDate);
            Assert.False(files[1].TreatAsCapturedConsole);
            Assert.Equal("Results", files[2].DisplayName);
        }

        [Fact]
        public void NotificationIsSent()
        {
            var message = new NotificationMessage();
            Run(() => { adTempus.SendNotificationMessage(message); return null; });
            // The context holds the very message object that was sent.
            Assert.Same(message, context.Notifications.Single());
        }

        [Fact]
        public void SleepAnswersWhetherTheJobMayGoOn()
        {
            // Sleep returns true normally. Once the context has had RequestTermination, it returns
            // false.
            Assert.Equal(true, Run(() => adTempus.Sleep(20)));
            context.RequestTermination();
            Assert.Equal(false, Run(() => adTempus.Sleep(60000)));
        }

        [Fact]
        public void AdditionalResultIsSaved()
        {
            Run(() => { adTempus.SetAdditionalResult("Rows", "120"); adTempus.SetAdditionalResult("Note", null); return null; });
            // Results are kept in call order, and a null value is stored as null.
            Assert.Equal(new[] { new KeyValuePair<string, string>("Rows", "120"), new KeyValuePair<string, string>("Note", null) }, context.AdditionalResults);
        }

        [Fact]
        public void OnDemandResponsesAreRequested()
        {
            var parms = new ResponseParameters();
            Run(() => { adTempus.ExecuteOnDemandResponses("late"); adTempus.ExecuteOnDemandResponses("failed", parms); return null; });
            // Each request pairs the response name with its parameters, or null when none are
            // passed.
            Assert.Equal(new[] { "late", "failed" }, context.OnDemandRequests.Select(r => r.Key));
            Assert.Null(context.OnDemandRequests[0].Value);
            Assert.Same(parms, context.OnDemandRequests[1].Value);
        }

        [Fact]
        public void OutcomesAreSet()
        {
            Run(() => { adTempus.SetStepOutcome((ExecutionOutcome)2, "skipped"); adTempus.SetJobOutcome((ExecutionOutcome)3); return null; });
            Assert.Equal((ExecutionOutcome)2, context.StepOutcome);
            Assert.Equal("skipped", context.StepOutcomeMessage);
            Assert.Equal((ExecutionOutcome)3, context.JobOutcome);
            // SetJobOutcome is given no message, so JobOutcomeMessage stays null.
            Assert.Null(context.JobOutcomeMessage);
        }

        [Fact]
        public void ConditionStatusIsStoredUnderItsKey()
        {
            // RunScript hands back the false that Run returned, and the status text is stored on
            // the context.
            Assert.Equal(false, context.RunScript(new Condition(), new ScriptParameters()));
            Assert.Equal("2 of 3 files found", context.ConditionStatus);
        }

        public static IEnumerable<object[]> TypedScripts()
        {
            // Each typed script is paired with the parameters type it expects. FileCondition and
            // FileTrigger both take FoundFileParameters.
            yield return new object[] { new ComputerMonitor(), new ComputerMonitorScriptParameters() };
            yield return new object[] { new DatabaseTask(), new DatabaseTaskScriptParameters() };
            yield return new object[] { new EmailProcessing(), new EmailProcessingParametersBase() };
            yield return new object[] { new EventLogMonitor(), new EventLogMonitorParameters() };
            yield return new object[] { new FileCondition(), new FoundFileParameters() };
            yield return new object[] { new FileTrigger(), new FoundFileParameters() };
            yield return new object[] { new ProcessTrigger(), new ProcessTriggerParameters() };
            yield return new object[] { new ResponseAction(), new ResponseActionScriptParameters() };
            yield return new object[] { new ResponseEvent(), new ResponseEventScriptParameters() };
            yield return new object[] { new SuccessRule(), new SuccessRuleScriptParameters(5) };
            yield return new object[] { new WMITrigger(), new WMITriggerParameters() };
        }

        [Theory]
        [MemberData(nameof(TypedScripts))]
        public void TypedScriptReceivesItsParameters(UserScriptBase script, IScriptParameters parameters)
        {
            // The same parameters object must come back, not a copy.
            Assert.Same(parameters, context.RunScript(script, parameters));
        }

        [Fact]
        public void ResponseActionParametersKeepTheirResultAfterSerialization()
        {
            var sent = new ResponseActionScriptParameters { ExitCode = 3, TaskResult = "Failed", DefaultMessageSubject = "Job failed" };
            // The parameters go through a DataContract serialize and deserialize round trip before
            // the run, and the result fields must survive it.
            var received = (IResponseActionScriptParameters)context.RunScript(new ResponseAction(),
                SerializationUtility.DataContractDeserialize<ResponseActionScriptParameters>(SerializationUtility.DataContractSerialize(sent)));
            Assert.Equal(3, received.ExitCode);
            Assert.Equal("Failed", received.TaskResult);
            Assert.Equal("Job failed", received.DefaultMessageSubject);
        }

        [Fact]
        public void CustomTaskRunsWithTheTaskContext()
        {
            context.JobVariables["Day"] = "Monday";
            // ExecuteTask returns Execute's bool, and Result holds the expanded pattern.
            Assert.True(context.ExecuteTask(new Executor(), new Settings { Pattern = "backup-%Day%" }));
            Assert.Equal("backup-Monday", context.Result);
            // ServerProperties.HostComputer matches the machine name, so the logged text is
            // Environment.MachineName.
            Assert.Equal(Environment.MachineName, context.Messages.Single().Text);
        }

        [Fact]
        public void NullArgumentsAreRefused()
        {
            // Each null argument makes an ArgumentNullException escape the run, and neither call
            // leaves a message or result behind.
            Assert.Throws<ArgumentNullException>(() => Run(() => { adTempus.LogMessage(MessageTypeEnum.Error, 0, null); return null; }));
            Assert.Throws<ArgumentNullException>(() => Run(() => { adTempus.SetAdditionalResult(null, "x"); return null; }));
            Assert.Empty(context.Messages);
            Assert.Empty(context.AdditionalResults);
        }

        [Fact]
        public void ParametersOfTheWrongTypeFailWhenRead()
        {
            // A SuccessRule script run with a plain ScriptParameters ends in an
            // InvalidCastException out of RunScript.
            Assert.Throws<InvalidCastException>(() => context.RunScript(new SuccessRule(), new ScriptParameters()));
        }
    }
}
