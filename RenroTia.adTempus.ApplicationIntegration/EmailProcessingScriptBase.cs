using System.Net.Mail;
using RenroTia.adTempus.ApplicationIntegration.Internal;
namespace RenroTia.adTempus.ApplicationIntegration
{
    //$BeginIgnoreXML
    /// <summary>
    /// Class providing a framework for user scripts of type E-Mail Processing 
    /// </summary>
    public abstract class EmailProcessingScriptBase : TypedUserScriptBase<IEmailProcessingParameters, EmailProcessingParametersBase>
    {
    }
    //$EndIgnoreXML
}
