/*
 * Data-contract carrier of one event log entry for Event Log Monitor scripts, with public setters
 * for the host to fill.
 */
using System;
using System.Runtime.Serialization;
using RenroTia.adTempus.Shared.Attributes;
namespace RenroTia.adTempus.ApplicationIntegration.Internal
{
    /// <exclude />
    [DataContract]
    [InternalUse]
    public class EventLogMonitorParameters : ScriptParameters, IEventLogMonitorParameters
    {
        /// <summary>
        /// Default constructor
        /// </summary>
        public EventLogMonitorParameters()
        {
            // LogName, SourceName, CategoryDescription and Message start empty; EventTypeName and
            // Keywords stay null, Category and EventID stay 0, and Timestamp stays
            // DateTime.MinValue until set.
            LogName = "";
            SourceName = "";
            CategoryDescription = "";
            // Assigning 0 matches the int default, so EventType reads the same as Category and
            // EventID after construction.
            EventType = 0;
            Message = "";
        }

        [DataMember]
        public string LogName { get; set; }
        [DataMember]
        public string SourceName { get; set; }
        [DataMember]
        public int Category { get; set; }
        [DataMember]
        public string CategoryDescription { get; set; }
        [DataMember]
        public int EventType { get; set; }
        [DataMember]
        public string EventTypeName { get; set; }
        [DataMember]
        public int EventID { get; set; }
        [DataMember]
        public string Message { get; set; }
        [DataMember]
        public DateTime Timestamp { get; set; }
        /// <summary>
        /// Keywords is also writable through IEventLogMonitorParameters, so a script may overwrite
        /// it.
        /// </summary>
        [DataMember]
        public string Keywords { get; set; }
    }
}
