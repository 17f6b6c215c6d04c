/*
 * Lists the states a job execution task's submission can report, from new to failure.
 */
namespace RenroTia.adTempus.Transport
{
    public enum JobExecutionTaskSubmissionResult
    {
        New,
        PendingDispatch,
        Submitted,
        SubmissionFailed,
        ConfigurationError
    }
}
