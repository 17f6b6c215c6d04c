/*
 * Read-only inputs for a Response Action script: the job event or custom event ID, messages,
 * optional exit code, task result and default message subject.
 */
using RenroTia.adTempus.Shared;
namespace RenroTia.adTempus.ApplicationIntegration
{
    public interface IResponseActionScriptParameters : IScriptParameters
    {
        JobEvent EventID { get; }
        string CustomEventID { get; }
        Message[] Messages { get; }
        int? ExitCode { get; }
        string TaskResult { get; }
        string DefaultMessageSubject { get; }
    }
}
