using RenroTia.adTempus.ApplicationIntegration.Internal;
using System.Diagnostics.CodeAnalysis;
namespace RenroTia.adTempus.ApplicationIntegration
{
    //$BeginIgnoreXML
    /// <summary>
    /// Class providing a framework for user scripts of type Process Trigger.
    /// The process event data is passed to your script in the Parameters property as an
    /// <see cref="IProcessTriggerParameters"/> object.
    /// </summary>
    public abstract class ProcessTriggerScriptBase : TypedUserScriptBase<IProcessTriggerParameters, ProcessTriggerParameters>
    {
    }
    //$EndIgnoreXML
}
