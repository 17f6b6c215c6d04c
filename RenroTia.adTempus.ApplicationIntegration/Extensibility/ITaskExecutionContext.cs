namespace RenroTia.adTempus.ApplicationIntegration.Extensibility
{
    /// <summary>
    /// The context a custom task executes in.
    /// </summary>
    public interface ITaskExecutionContext : IExecutionContext
    {
    }
}
