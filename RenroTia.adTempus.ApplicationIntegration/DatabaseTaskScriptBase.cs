using RenroTia.adTempus.ApplicationIntegration.Internal;
using System.Diagnostics.CodeAnalysis;

namespace RenroTia.adTempus.ApplicationIntegration
{
    //$BeginIgnoreXML
    /// <summary>
    /// Class providing a framework for user scripts of type Database Task
    /// </summary>
    public abstract class DatabaseTaskScriptBase: TypedUserScriptBase<IDatabaseTaskScriptParameters, DatabaseTaskScriptParameters>
    {
    }
    //$EndIgnoreXML
}
