/*
 * Describes one event log entry to an Event Log Monitor script: log, source, category, type, ID,
 * message and timestamp.
 */
using System;

namespace RenroTia.adTempus.ApplicationIntegration
{
    public interface IEventLogMonitorParameters : IScriptParameters
    {
        string LogName { get; }
        string SourceName { get; }
        int Category { get; }
        string CategoryDescription { get; }
        int EventType { get; }
        string EventTypeName { get; }
        int EventID { get; }
        string Message { get; }
        DateTime Timestamp { get; }
        /// <summary>
        /// Keywords is the only member here with a setter, so a script can change it through this
        /// interface.
        /// </summary>
        string Keywords { get; set; }
    }
}
