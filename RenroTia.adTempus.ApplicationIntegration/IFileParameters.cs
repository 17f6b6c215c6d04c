namespace RenroTia.adTempus.ApplicationIntegration
{
    /// <summary>
    /// Parameters of a File Condition script: the files the condition found.
    /// </summary>
    public interface IFileConditionParameters : IFoundFileParameters
    {
    }

    /// <summary>
    /// Parameters of a File Trigger script: the files that fired the trigger.
    /// </summary>
    public interface IFileTriggerParameters : IFoundFileParameters
    {
    }
}
