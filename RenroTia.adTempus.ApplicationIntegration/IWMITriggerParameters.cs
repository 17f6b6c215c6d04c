/*
 * Gives WMI Trigger scripts the WMI event as a ManagementBaseObject alongside the common
 * parameters.
 */
using RenroTia.adTempus.Shared;
using System.Management;
namespace RenroTia.adTempus.ApplicationIntegration
{
    public interface IWMITriggerParameters : IScriptParameters
    {
        ManagementBaseObject WMIEvent { get; }
    }
}
