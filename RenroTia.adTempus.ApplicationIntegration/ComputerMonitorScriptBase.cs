using RenroTia.adTempus.ApplicationIntegration.Internal;
using System.Diagnostics.CodeAnalysis;

namespace RenroTia.adTempus.ApplicationIntegration
{
    //$BeginIgnoreXML
    /// <summary>
    /// Class providing a framework for user scripts of type Computer Monitor.
    /// </summary>
    public abstract class ComputerMonitorScriptBase : TypedUserScriptBase<IComputerMonitorScriptParameters, ComputerMonitorScriptParameters>
    {
    }
    //$EndIgnoreXML
}
