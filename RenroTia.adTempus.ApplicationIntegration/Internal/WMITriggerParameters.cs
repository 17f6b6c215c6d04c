/*
 * Carries a WMI event as a byte array for serialization and turns it back into a
 * ManagementBaseObject on first read, caching the result in a field that is not serialized.
 */
using System;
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
    public class WMITriggerParameters : ScriptParameters, IWMITriggerParameters
    {
        /// <exclude />
        [NonSerialized]
        [XmlIgnore]
        private ManagementBaseObject _wmiEvent;

        /// <summary>
        /// This byte form is the only member here marked DataMember, so it is the whole serialized
        /// state of the event.
        /// </summary>
        [DataMember]
        public byte[] WMIEventData;

        [XmlIgnore]
        public ManagementBaseObject WMIEvent
        {
            get
            {
                // Without event bytes the property returns null and does not touch the cache.
                if (WMIEventData == null) { return null; }
                // Deserializes only while nothing is cached; after a successful read, later
                // changes to WMIEventData are not reflected.
                if (_wmiEvent == null)
                {
                    try
                    {
                        // The 'as' cast yields null when the bytes hold some other type.
                        _wmiEvent = SerializationUtility.DeserializeObject(WMIEventData) as ManagementBaseObject;
                    }
                    catch (Exception)
                    {

                    }
                }
                // If deserialization threw or produced another type, null is returned and the next
                // read tries again.
                return _wmiEvent;
            }
        }
    }
}
