using System;
using System.Runtime.Serialization;

namespace RenroTia.adTempus.Shared
{
    /// <summary>
    /// An installed feature of the server, as reported at logon.
    /// </summary>
    [DataContract]
    public class FeatureInformation
    {
    }

    /// <summary>
    /// A notice about available software updates, as reported at logon.
    /// </summary>
    [DataContract]
    public class SoftwareUpdateMessage
    {
    }

    /// <summary>
    /// The times at which a job runs or is scheduled to run.
    /// </summary>
    [DataContract]
    public class JobExecutionTimes
    {
    }

    /// <summary>
    /// A Windows event log on the server (not System.Diagnostics.EventLog).
    /// </summary>
    [DataContract]
    public class EventLog
    {
    }

    /// <summary>
    /// A Windows account or group identity (not System.Security.Principal.SecurityIdentifier).
    /// </summary>
    [DataContract]
    public class SecurityIdentifier
    {
    }

    /// <summary>
    /// A server linked to this one.
    /// </summary>
    [DataContract]
    public class LinkedServer
    {
    }

    /// <summary>
    /// A Windows service on the server.
    /// </summary>
    [DataContract]
    public class ServiceInfo
    {
    }

    /// <summary>
    /// A tag and the objects carrying it.
    /// </summary>
    [DataContract]
    public class TagInformation
    {
    }

    /// <summary>
    /// Load figures of the server.
    /// </summary>
    [DataContract]
    public class ServerLoadInfo
    {
    }

    /// <summary>
    /// A certificate the server can use.
    /// </summary>
    [DataContract]
    public class SecurityCertificate
    {
    }

    /// <summary>
    /// Details sent with a diagnostic report.
    /// </summary>
    [DataContract]
    public class DiagnosticSubmissionInformation
    {
    }

    /// <summary>
    /// Which jobs to fetch.
    /// </summary>
    [DataContract]
    public class JobFetchFilter
    {
    }

    /// <summary>
    /// Short identifying data of a job.
    /// </summary>
    [DataContract]
    public class JobLookupInfo
    {
    }

    /// <summary>
    /// A job group with its children, for building a tree quickly.
    /// </summary>
    [DataContract]
    public class FastTreeGroup
    {
    }

    /// <summary>
    /// Which jobs a query selects.
    /// </summary>
    [DataContract]
    public class JobQueryParameters
    {
    }

    /// <summary>
    /// Which job instances a history query selects.
    /// </summary>
    [DataContract]
    public class InstanceQueryParameters
    {
        /// <summary>
        /// The earliest start time of the instances selected; null for no lower bound.
        /// </summary>
        [DataMember]
        public DateTime? StartTime { get; set; }

        /// <summary>
        /// The latest start time of the instances selected; null for no upper bound.
        /// </summary>
        [DataMember]
        public DateTime? EndTime { get; set; }
    }

    /// <summary>
    /// Which log messages a query selects.
    /// </summary>
    [DataContract]
    public class LogQueryParameters
    {
    }

    /// <summary>
    /// Text recorded with a change in the change log.
    /// </summary>
    [DataContract]
    public class ChangeLogParameters
    {
    }

    /// <summary>
    /// Which change log entries a query selects.
    /// </summary>
    [DataContract]
    public class ChangeLogQueryParameters
    {
    }

    /// <summary>
    /// What to export and how.
    /// </summary>
    [DataContract]
    public class ExportOptions
    {
    }

    /// <summary>
    /// How to import, including an escrow password when the data needs one.
    /// </summary>
    [DataContract]
    public class ImportOptions
    {
    }

    /// <summary>
    /// Object types and counts, escrow and version of import data.
    /// </summary>
    [DataContract]
    public class ImportFileInformation
    {
    }

    /// <summary>
    /// A date on which a schedule runs.
    /// </summary>
    [DataContract]
    public class ScheduleMatchDate
    {
    }

    /// <summary>
    /// A span between two times.
    /// </summary>
    [DataContract]
    public class DateTimeRange
    {
    }

    /// <summary>
    /// The text to search for, its replacement, and where to look.
    /// </summary>
    [DataContract]
    public class ObjectSearchOptions
    {
    }

    /// <summary>
    /// Settings for connecting to a database.
    /// </summary>
    [DataContract]
    public class DatabaseConnectionSettings
    {
    }

    /// <summary>
    /// The variable tokens and inline functions to look for.
    /// </summary>
    [DataContract]
    public class TokenSearchOptions
    {
    }
}

namespace RenroTia.adTempus.Shared.FileBrowse
{
    /// <summary>
    /// A folder on the server, as listed when browsing for files (not System.IO.DirectoryInfo).
    /// </summary>
    [DataContract]
    public class DirectoryInfo
    {
    }
}

namespace RenroTia.adTempus.Shared.ObjectComparison
{
    /// <summary>
    /// The differences found between two objects.
    /// </summary>
    [DataContract]
    public class ObjectComparison
    {
    }
}

namespace RenroTia.adTempus
{
    /// <summary>
    /// Exception helpers.
    /// </summary>
    public static class ExceptionExtensions
    {
        /// <summary>
        /// The message of <paramref name="exception"/> followed by those of its inner exceptions.
        /// </summary>
        public static string GetRecursiveMessage(this Exception exception)
        {
            string text = exception.Message;
            for (Exception inner = exception.InnerException; inner != null; inner = inner.InnerException)
            {
                text += " ---> " + inner.Message;
            }
            return text;
        }
    }
}
