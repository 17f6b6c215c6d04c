/*
 * Carries a DataSet for Database Task scripts; outside this class the DataSet can be set only by a
 * constructor or by the serializer.
 */
using System.Data;
using System.Runtime.Serialization;
using RenroTia.adTempus.Shared.Attributes;

namespace RenroTia.adTempus.ApplicationIntegration.Internal
{
    /// <exclude />
    [DataContract]
    [InternalUse]
    public class DatabaseTaskScriptParameters : ScriptParameters, IDatabaseTaskScriptParameters
    {
        /// <summary>
        /// A DataMember on a property with a private setter can still be assigned by data contract
        /// deserialization.
        /// </summary>
        [DataMember]
        public DataSet DataSet { get; private set; }

        /// <summary>
        /// Default constructor
        /// </summary>
        public DatabaseTaskScriptParameters()
        {
            // A new empty DataSet, so the property is not null after default construction.
            DataSet = new DataSet();
        }
        /// <summary>
        /// Constructor that accepts an existing dataset
        /// </summary>
        /// <param name="results"></param>
        public DatabaseTaskScriptParameters(DataSet results)
        {
            // Stores the given reference without copying it; passing null leaves the property
            // null.
            DataSet = results;
        }
    }
}
