using System.Diagnostics.CodeAnalysis;
using RenroTia.adTempus.ApplicationIntegration.Internal;
namespace RenroTia.adTempus.ApplicationIntegration
{
    //$BeginIgnoreXML
    /// <summary>
    /// Class providing a framework for user scripts of type WMI Trigger.
    /// The WMI event data is passed to your script in the Parameters property as an
    /// <see cref="IWMITriggerParameters"/> object.
    /// </summary>

    public abstract class WMITriggerScriptBase : TypedUserScriptBase<IWMITriggerParameters, WMITriggerParameters>
    {
    }
    //$EndIgnoreXML
}
