using RenroTia.adTempus.ApplicationIntegration.Internal;
using System.Diagnostics.CodeAnalysis;
namespace RenroTia.adTempus.ApplicationIntegration
{
    //$BeginIgnoreXML
    /// <summary>
    /// Class providing a framework for user scripts of type File Trigger.
    /// The files that were found are passed to the script as
    /// <see cref="RenroTia.adTempus.Shared.IFoundFileInfo">IFoundFileInfo</see> objects.
    /// </summary>
    public abstract class FileTriggerScriptBase :
        TypedUserScriptBase<IFileTriggerParameters, FoundFileParameters>
    {
    }
    //$EndIgnoreXML
}
