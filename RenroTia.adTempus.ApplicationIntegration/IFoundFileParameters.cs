/*
 * Exposes the files a file search found as one array, on top of the common parameters.
 */
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.ApplicationIntegration
{
    public interface IFoundFileParameters : IScriptParameters
    {
        IFoundFileInfo[] FoundFiles { get; }
    }
}
