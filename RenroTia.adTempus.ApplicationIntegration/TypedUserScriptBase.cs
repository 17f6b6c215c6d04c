using RenroTia.adTempus.ApplicationIntegration.Internal;
using System.Diagnostics.CodeAnalysis;
namespace RenroTia.adTempus.ApplicationIntegration
{
    //$BeginIgnoreXML
    /// <summary>
    /// Base class for a typed script. Typed scripts use a specific type of parameters structure to receive input
    /// from the execution framework.
    /// </summary>
    /// <typeparam name="ParametersInterface">The interface type through which the script accesses its parameters.</typeparam>
    /// <typeparam name="ParametersClass">The actual parameter structure class type that you will receive from the execution framework. This object will always be castable to <typeparamref name="ParametersInterface"/>.</typeparam>
    public abstract class TypedUserScriptBase<ParametersInterface, ParametersClass> : 
        UserScriptBase 
        where ParametersInterface : IScriptParameters
        where ParametersClass : ParametersInterface, new()

    {
        /// <summary>
        /// Parameters structure that is passed to this script; before the execution framework has called Initialize(),
        /// a new empty parameters structure is returned.
        /// </summary>
        protected virtual new ParametersInterface Parameters 
        { 
            get {
                // Before Initialize, each read builds a fresh empty structure, so changes made to
                // it are lost on the next read.
                if (base.Parameters == null) { return new ParametersClass(); }
                // A direct cast: parameters of the wrong type passed to Initialize throw
                // InvalidCastException here, not inside Initialize.
                return (ParametersInterface) base.Parameters;
            }
        }
    }
    //$EndIgnoreXML
}
