using RenroTia.adTempus.Shared;
using RenroTia.adTempus.Shared.Extensibility;
namespace RenroTia.adTempus.ApplicationIntegration.Extensibility
{
    /// <summary>
    /// Defines a task executor that executes a specific extension task type.
    /// </summary>
    public interface ICustomTaskExecutor : IExtensionExecutor
    {
        /// <summary>
        /// The returned flag and returnvalue are separate outputs, so both have to be set before
        /// the method returns.
        /// </summary>
        bool Execute(ICustomObjectSettings taskDefinition, ITaskExecutionContext context, out object returnvalue);
    }
}
