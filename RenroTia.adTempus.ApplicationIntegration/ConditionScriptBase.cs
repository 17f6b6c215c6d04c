using RenroTia.adTempus.Shared;
using System.Diagnostics.CodeAnalysis;

namespace RenroTia.adTempus.ApplicationIntegration
{
    //$BeginIgnoreXML
    /// <summary>
    /// Class providing a framework for user scripts of type Condition
    /// </summary>
    public abstract class ConditionScriptBase : UserScriptBase
    {

        /// <summary>
        /// Sets the status information of the condition that is being evaluated. The value is stored
        /// as an additional result of the current job step.
        /// </summary>
        /// <param name="statusInformation">The status description</param>
        protected void SetConditionStatus(string statusInformation)
        {

            // The key is a fixed string under which the condition status is stored; readers of the
            // step's additional results must use the same key.
            ScriptHostInterface.SetAdditionalResult("ConditionStatusAdditionalInformation", statusInformation);
        }
    }
    //$EndIgnoreXML
}
