using System.Runtime.Serialization;
using RenroTia.adTempus.Shared.Attributes;
namespace RenroTia.adTempus.ApplicationIntegration.Internal
{
    /// <exclude />
    [DataContract]
    [InternalUse]
    public class SuccessRuleScriptParameters :
        ScriptParameters,
        ISuccessRuleScriptParameters
    {
        /// <summary>
        /// Default constructor 
        /// </summary>
        public SuccessRuleScriptParameters()
        {
            // The default constructor reports exit code 0 when no process result has been
            // supplied.
            ExitCode = 0;
        }
        /// <summary>
        /// Constructor used to create an initialized structure
        /// </summary>
        /// <param name="exitCode">The exit code that the process launched in the step returned</param>
        public SuccessRuleScriptParameters(int exitCode)
        {
            ExitCode = exitCode;
        }
        /// <summary>
        /// Exit code that the process launched in the step returned
        /// </summary>
        [DataMember]
        public int ExitCode { get; private set; }

    }
}
