/*
 * Gives Database Task scripts read access to a DataSet alongside the common job parameters.
 */
using System.Data;
namespace RenroTia.adTempus.ApplicationIntegration
{
    public interface IDatabaseTaskScriptParameters : IScriptParameters
    {
        DataSet DataSet { get; }
    }
}
