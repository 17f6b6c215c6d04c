using System;
using RenroTia.adTempus.ApplicationIntegration.Internal;
using System.Diagnostics.CodeAnalysis;
namespace RenroTia.adTempus.ApplicationIntegration
{
    //$BeginIgnoreXML
    /// <summary>
    /// Class providing a framework for user scripts of type Response Action
    /// </summary>
    public abstract class ResponseActionScriptBase: TypedUserScriptBase<IResponseActionScriptParameters, ResponseActionScriptParameters>
    {
    }
    //$EndIgnoreXML
}
