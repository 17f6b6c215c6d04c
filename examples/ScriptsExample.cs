using System;
using RenroTia.adTempus.ApplicationIntegration;
using RenroTia.adTempus.ApplicationIntegration.Internal;
using ScriptHost;

namespace Examples
{
    /// <summary>
    /// A success rule, written as a user would: the step succeeds when its program ended with exit code 0.
    /// </summary>
    public class ExitCodeRule : SuccessRuleScriptBase
    {
        /// <summary>
        /// Checks the exit code and reports it to the job.
        /// </summary>
        public override object Run()
        {
            int exitCode = Parameters.ExitCode;
            adTempus.JobVariables["LastExitCode"] = exitCode.ToString();
            adTempus.Checkpoint = "exit code checked";
            string text = adTempus.ReplaceVariableTokens("%ReportName% ended with exit code %LastExitCode%");
            adTempus.LogMessage(exitCode == 0 ? MessageTypeEnum.Informational : MessageTypeEnum.Warning, exitCode, text);
            return exitCode == 0;
        }
    }

    /// <summary>
    /// Runs the success rule through the script host stand-in for two exit codes and prints what the host recorded.
    /// </summary>
    public static class ScriptsExample
    {
        /// <summary>
        /// Runs the example.
        /// </summary>
        public static int Run()
        {
            foreach (int exitCode in new[] { 0, 3 })
            {
                var context = new ScriptJobContext("job-1", "17", "step-1", 1);
                context.JobVariables["ReportName"] = "Nightly sales";
                object result = context.RunScript(new ExitCodeRule(), new SuccessRuleScriptParameters(exitCode));
                Console.WriteLine("exit code " + exitCode + ":");
                Console.WriteLine("  result:       " + result);
                Console.WriteLine("  checkpoint:   " + context.Checkpoint);
                Console.WriteLine("  LastExitCode: " + context.JobVariables["LastExitCode"]);
                foreach (LoggedMessage message in context.Messages)
                {
                    Console.WriteLine("  logged:       " + message);
                }
            }
            return 0;
        }
    }
}
