using RenroTia.adTempus.ApplicationIntegration.Internal;
using System.Diagnostics.CodeAnalysis;
namespace RenroTia.adTempus.ApplicationIntegration
{
    //$BeginIgnoreXML
    /// <summary>
    /// Class providing a framework for user scripts of type Success Rule.
    /// </summary>
    /// <remarks>
    /// The parameters of the script implement <see cref="ISuccessRuleScriptParameters"/>,
    /// which provides the <see cref="ISuccessRuleScriptParameters.ExitCode"/> property.
    /// </remarks>
    public abstract class SuccessRuleScriptBase :
        TypedUserScriptBase<ISuccessRuleScriptParameters, SuccessRuleScriptParameters>
    {
    }
    //$EndIgnoreXML
}
