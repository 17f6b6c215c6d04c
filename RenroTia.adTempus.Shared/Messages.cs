using System.Collections.Generic;
using System.Runtime.Serialization;

namespace RenroTia.adTempus.Shared
{
    /// <summary>
    /// A message reported to a user or sent back as the detail of a fault.
    /// </summary>
    [DataContract]
    public class Message
    {
        /// <summary>
        /// The message text.
        /// </summary>
        [DataMember]
        public string Text { get; set; }

        /// <summary>
        /// The display name of a severity, e.g. "Error".
        /// </summary>
        public static string SeverityDescription(MessageType type)
        {
            return type.ToString();
        }
    }

    /// <summary>
    /// Messages returned by a server operation, with an optional XML text result.
    /// </summary>
    [DataContract]
    public class MessageCollection
    {
        /// <summary>
        /// Creates an empty collection.
        /// </summary>
        public MessageCollection()
        {
            Items = new List<Message>();
        }

        /// <summary>
        /// The messages.
        /// </summary>
        [DataMember]
        public List<Message> Items { get; private set; }

        /// <summary>
        /// XML text that an operation returns in place of a file when it is small.
        /// </summary>
        [DataMember]
        public string XMLText { get; set; }

        /// <summary>
        /// The number of messages.
        /// </summary>
        public int Count
        {
            get { return Items.Count; }
        }

        /// <summary>
        /// Adds a message.
        /// </summary>
        public void Add(Message message)
        {
            Items.Add(message);
        }
    }
}
