/*
 * Exposes the task result string to Response Event scripts alongside the common parameters.
 */
using RenroTia.adTempus.Shared;
namespace RenroTia.adTempus.ApplicationIntegration
{
    public interface IResponseEventScriptParameters : IScriptParameters
    {
        string TaskResult { get; }
    }
}
