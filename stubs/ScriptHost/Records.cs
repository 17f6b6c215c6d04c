// Part of the stand-in for the scheduler's script runner/host: what the in-memory job context records,
// and the server properties it hands to custom-task plug-ins.
using System;
using RenroTia.adTempus.ApplicationIntegration;
using RenroTia.adTempus.Shared;

namespace ScriptHost
{
    /// <summary>
    /// A message written to the job history.
    /// </summary>
    public class LoggedMessage
    {
        /// <summary>
        /// Creates the record of a message.
        /// </summary>
        public LoggedMessage(MessageTypeEnum messageType, int messageCode, string text)
        {
            MessageType = messageType;
            MessageCode = messageCode;
            Text = text;
        }

        /// <summary>
        /// Gets the type of the message.
        /// </summary>
        public MessageTypeEnum MessageType { get; private set; }

        /// <summary>
        /// Gets the message code.
        /// </summary>
        public int MessageCode { get; private set; }

        /// <summary>
        /// Gets the message text.
        /// </summary>
        public string Text { get; private set; }

        /// <summary>
        /// Returns the message as "type code: text".
        /// </summary>
        public override string ToString()
        {
            return MessageType + " " + MessageCode + ": " + Text;
        }
    }

    /// <summary>
    /// A file, or file data, captured into the job history.
    /// </summary>
    public class CapturedFile
    {
        /// <summary>
        /// Creates the record of a capture.
        /// </summary>
        public CapturedFile(string fileName, string originalPath, string displayName, byte[] contents, DateTime? fileDate, bool treatAsCapturedConsole)
        {
            FileName = fileName;
            OriginalPath = originalPath;
            DisplayName = displayName;
            Contents = contents;
            FileDate = fileDate;
            TreatAsCapturedConsole = treatAsCapturedConsole;
        }

        /// <summary>
        /// Gets the name of the file.
        /// </summary>
        public string FileName { get; private set; }

        /// <summary>
        /// Gets the original path given, if any.
        /// </summary>
        public string OriginalPath { get; private set; }

        /// <summary>
        /// Gets the display name given for a captured file.
        /// </summary>
        public string DisplayName { get; private set; }

        /// <summary>
        /// Gets the contents given for captured file data; null for a captured file.
        /// </summary>
        public byte[] Contents { get; private set; }

        /// <summary>
        /// Gets the date given for captured file data; null for a captured file.
        /// </summary>
        public DateTime? FileDate { get; private set; }

        /// <summary>
        /// Gets a value indicating whether the data is to be handled as console output.
        /// </summary>
        public bool TreatAsCapturedConsole { get; private set; }
    }

    /// <summary>
    /// The properties of the server a job step runs on, as the caller sets them.
    /// </summary>
    public class ServerProperties : IServerProperties
    {
        /// <summary>
        /// Gets or sets the unique installation identifier.
        /// </summary>
        public Guid InstanceID { get; set; }

        /// <summary>
        /// Gets or sets the host name of the server.
        /// </summary>
        public string HostComputer { get; set; } = System.Environment.MachineName;

        /// <summary>
        /// Gets or sets the instance name of the server.
        /// </summary>
        public string InstanceName { get; set; }

        /// <summary>
        /// Gets or sets the time zone properties of the server.
        /// </summary>
        public string TimeZoneProperties { get; set; } = TimeZoneInfo.Local.Id;

        /// <summary>
        /// Gets or sets the server version.
        /// </summary>
        public string ServerVersion { get; set; }

        /// <summary>
        /// Gets or sets the operating mode of the server.
        /// </summary>
        public EngineMode EngineMode { get; set; } = EngineMode.Server;

        /// <summary>
        /// Gets or sets the operating system version.
        /// </summary>
        public int OperatingSystemVersion { get; set; } = System.Environment.OSVersion.Version.Major;
    }
}
