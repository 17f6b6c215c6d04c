using System;
using System.Diagnostics.CodeAnalysis;
namespace RenroTia.adTempus.ApplicationIntegration
{
    //$BeginIgnoreXML
    /// <summary>
    /// Base class for all user scripts. 
    /// </summary>
    [Serializable]
    public abstract class UserScriptBase : MarshalByRefObject
    {
        /// <summary>
        /// Initializes the user script with its parameters and the host interface.
        /// </summary>
        /// <param name="host">The host interface used by <see cref="ScriptHostInterface"/>.</param>
        /// <param name="sourceParameters">The parameters passed to the script.</param>
        internal void Initialize(IApplicationIntegration host, IScriptParameters sourceParameters)
        {
            // Parameters is set before the host, and both must be in place before Run is called.
            Parameters = sourceParameters;
            // The host is stored in a static field, so initializing one script replaces the host
            // for every script in the process.
            ScriptHostInterface.SetHost(host);
        }

        /// <summary>
        /// Parameters structure that is passed to this script; this variable is not available until after the execution framework has called Initialize().
        /// </summary>
        protected virtual IScriptParameters Parameters { get; private set; }

        /// <summary>
        /// The main script method, which is called by the execution framework hosting your script.
        /// </summary>
        /// <returns>The result of the script.</returns>
        public abstract object Run();
        //$EndIgnoreXML
    }
}
