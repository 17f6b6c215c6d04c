using RenroTia.adTempus.ApplicationIntegration.Internal;
using System.Diagnostics.CodeAnalysis;

namespace RenroTia.adTempus.ApplicationIntegration
{
    //$BeginIgnoreXML
    /// <summary>
    /// Class providing a framework for user scripts of type Event Log Monitor.
    /// The Event Log data is passed to your script in the Parameters property as an
    /// <see cref="IEventLogMonitorParameters"/> object.
    /// </summary>
    public abstract class EventLogMonitorScriptBase : TypedUserScriptBase<IEventLogMonitorParameters, EventLogMonitorParameters>
    {
    }
    //$EndIgnoreXML
}
