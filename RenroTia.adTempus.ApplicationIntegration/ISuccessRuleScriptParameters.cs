/*
 * Gives Success Rule scripts the exit code as a plain int, alongside the common parameters.
 */
namespace RenroTia.adTempus.ApplicationIntegration
{
    public interface ISuccessRuleScriptParameters : IScriptParameters
    {
        int ExitCode { get; }
    }
}
