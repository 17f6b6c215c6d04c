using RenroTia.adTempus.ApplicationIntegration.Internal;
using System.Diagnostics.CodeAnalysis;
namespace RenroTia.adTempus.ApplicationIntegration
{
    //$BeginIgnoreXML
    /// <summary>
    /// Baseclass type for the Response Event script
    /// </summary>
    public abstract class ResponseEventScriptBase : TypedUserScriptBase<IResponseEventScriptParameters, ResponseEventScriptParameters> { }
    //$EndIgnoreXML
}
