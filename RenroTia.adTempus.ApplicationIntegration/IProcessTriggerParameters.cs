/*
 * Adds process details (trigger event, process name and ID) to the WMI event data of a WMI
 * trigger.
 */
using RenroTia.adTempus.Shared;
using System.Management;
namespace RenroTia.adTempus.ApplicationIntegration
{
    public interface IProcessTriggerParameters : IWMITriggerParameters
    {
        ProcessTriggerOptions TriggerEvent { get; }
        string ProcessName { get; }
        int ProcessID { get; }
    }
}
