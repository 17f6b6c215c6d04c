/*
 * Data-contract carrier that adds the task result string to the common parameters for Response
 * Event scripts; it stays null unless set.
 */
using System.Runtime.Serialization;
using RenroTia.adTempus.Shared.Attributes;
namespace RenroTia.adTempus.ApplicationIntegration.Internal
{
    /// <exclude />
    [DataContract]
    [InternalUse]
    public class ResponseEventScriptParameters : ScriptParameters, IResponseEventScriptParameters
    {
        [DataMember]
        public string TaskResult { get; set; }
    }
}
