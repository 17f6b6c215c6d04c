/*
 * Read-only view a Computer Monitor script gets of one check: the target, error details, action,
 * failure count, last success time and raw server response.
 */
using System;

namespace RenroTia.adTempus.ApplicationIntegration
{
    public interface IComputerMonitorScriptParameters : IScriptParameters
    {
        string TargetURL { get; }
        string ErrorMessage { get; }
        int LastErrorCode { get; }
        string Action { get; }
        int FailureCount { get; }
        DateTime? LastSuccessTimeUTC { get; }
        byte[] ServerResponse { get; }
    }
}
