using System;
using RenroTia.adTempus.Shared;
namespace RenroTia.adTempus.ApplicationIntegration
{
    /// <summary>
    /// Provides information about the server on which the current job is running.
    /// </summary>
    public interface IServerProperties
    {
        /// <summary>
        /// Unique installation identifier
        /// </summary>
        Guid InstanceID { get; }
        /// <summary>
        /// Gets the host name of the server itself.
        /// </summary>
        string HostComputer { get; }
        /// <summary>
        /// Gets the instance name of the server.
        /// </summary>
        string InstanceName { get; }
        /// <summary>
        /// Gets the time zone properties of the server.
        /// </summary>
        string TimeZoneProperties { get; }
        /// <summary>
        /// Server application version.
        /// </summary>
        string ServerVersion { get; }
        /// <summary>
        /// Server operating mode
        /// </summary>
        EngineMode EngineMode { get; }
        /// <summary>
        /// Operating system version.
        /// </summary>
        int OperatingSystemVersion { get; }
    }
}
