/*
 * Extends the WMI trigger parameters with process details, so a script gets both the raw WMI event
 * and the trigger event, process name and process ID.
 */
using System.Management;
using System.Runtime.Serialization;
using System.Xml.Serialization;
using RenroTia.adTempus.Shared;
using RenroTia.adTempus.Shared.Attributes;

namespace RenroTia.adTempus.ApplicationIntegration.Internal
{
    /// <exclude />
    [DataContract]
    [InternalUse]
    public class ProcessTriggerParameters : WMITriggerParameters, IProcessTriggerParameters
    {
        [DataMember]
        public ProcessTriggerOptions TriggerEvent { get; set; }
        /// <summary>
        /// ProcessName stays null and ProcessID stays 0 until the host sets them.
        /// </summary>
        [DataMember]
        public string ProcessName { get; set; }
        [DataMember]
        public int ProcessID { get; set; }
    }
}
