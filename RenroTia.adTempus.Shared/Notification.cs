using System;
using System.Runtime.Serialization;

namespace RenroTia.adTempus.Shared.Notification
{
    /// <summary>
    /// A notification message a running job sends.
    /// </summary>
    [Serializable]
    [DataContract]
    public class NotificationMessage
    {
    }

    /// <summary>
    /// Values handed to responses that a script fires on demand.
    /// </summary>
    [Serializable]
    [DataContract]
    public class ResponseParameters
    {
    }
}

namespace RenroTia.adTempus.Shared.Extensibility
{
    /// <summary>
    /// An extension that carries out work for the scheduler.
    /// </summary>
    public interface IExtensionExecutor
    {
    }

    /// <summary>
    /// The settings of a custom object, as an extension receives them.
    /// </summary>
    public interface ICustomObjectSettings
    {
    }
}

namespace RenroTia.adTempus.Shared
{
    /// <summary>
    /// A file found by a file trigger or file condition.
    /// </summary>
    public interface IFoundFileInfo
    {
    }

    /// <summary>
    /// A file found by a file trigger or file condition, as handed to a script.
    /// </summary>
    [Serializable]
    [DataContract]
    public class FoundFileInfo : IFoundFileInfo
    {
    }
}
