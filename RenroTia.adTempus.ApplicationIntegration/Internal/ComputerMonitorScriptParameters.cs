/*
 * Data-contract carrier of computer monitor results that the host fills through public setters and
 * a script reads through IComputerMonitorScriptParameters. Each property is a DataMember, so it
 * takes part in data contract serialization along with the inherited common members.
 */
using System;
using System.Runtime.Serialization;
using RenroTia.adTempus.Shared.Attributes;
namespace RenroTia.adTempus.ApplicationIntegration.Internal
{
    /// <exclude />
    [Serializable]
    [DataContract]
    [InternalUse]
    public class ComputerMonitorScriptParameters : ScriptParameters, IComputerMonitorScriptParameters
    {
        /// <summary>
        /// Default constructor
        /// </summary>
        public ComputerMonitorScriptParameters()
        {
            // Strings start empty instead of null and the counters start at 0; LastSuccessTimeUTC
            // and ServerResponse are left null. DataContractSerializer does not run this
            // constructor, so these defaults do not apply to deserialized instances.
            TargetURL = "";
            ErrorMessage = "";
            LastErrorCode = 0;
            Action = "";
            FailureCount = 0;
        }

        [DataMember]
        public string TargetURL { get; set; }
        [DataMember]
        public string ErrorMessage { get; set; }
        [DataMember]
        public int LastErrorCode { get; set; }
        [DataMember]
        public string Action { get; set; }
        [DataMember]
        public int FailureCount { get; set; }
        [DataMember]
        public DateTime? LastSuccessTimeUTC { get; set; }
        [DataMember]
        public byte[] ServerResponse { get; set; }
    }
}
