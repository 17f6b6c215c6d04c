/*
 * Lists where a job execution task runs: locally, on the controller, or remotely.
 */
namespace RenroTia.adTempus.Transport
{
    public enum JobExecutionTaskExecutionLocation
    {
        Local,
        Controller,
        Remote
    }
}
