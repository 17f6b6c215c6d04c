/*
 * Holds the filter settings for a notification alert and round-trips them through data contract
 * serialization as a string. The settings are include and exclude lists of categories, message IDs
 * and message text, a list of included message types, and two flags. The constructor and the
 * deserialization hook both run the same initializer, so every list is non-null whether the object
 * is built or read back. The category and ID checks pass each include/exclude pair of lists to
 * Utility.CheckIncludeExcludeLists, while the message type check applies its own rules.
 * GetDescription turns the type, category and ID settings into one readable line.
 */
using RenroTia.adTempus.Internal;
using RenroTia.adTempus.Shared;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using System.Text;

namespace RenroTia.adTempus.EntityCore;

[DataContract]
public class NotificationAlertConfiguration
{
    public NotificationAlertConfiguration()
    {
        InitializeDefaults();
    }

    /// <summary>
    /// DataContractSerializer does not run constructors, so this hook creates the lists before
    /// members are read. Any list absent from the data stays empty rather than null.
    /// </summary>
    [OnDeserializing]
    private void OnDeserializing(StreamingContext context)
    {
        InitializeDefaults();
    }

    private void InitializeDefaults()
    {
        IncludeCategories = new List<int>();
        ExcludeCategories = new List<int>();
        IncludeMessageIDs = new List<int>();
        ExcludeMessageIDs = new List<int>();
        IncludeMessageTypes = new List<MessageType>();
        IncludeMessageText = new List<string>();
        ExcludeMessageText = new List<string>();
    }

    /// <summary>
    /// The private setters stop outside code from replacing the lists, but their contents can still
    /// be edited directly. The data contract serializer can still assign them.
    /// </summary>
    [DataMember]
    [ExtensionMember(IncludeInSearch = false, IncludeInProjection = true, IncludeInCompare = true)]
    public List<int> IncludeCategories { get; private set; }

    [DataMember]
    [ExtensionMember(IncludeInSearch = false, IncludeInProjection = true, IncludeInCompare = true)]
    public List<int> ExcludeCategories { get; private set; }

    [DataMember]
    [ExtensionMember(IncludeInSearch = false, IncludeInProjection = true, IncludeInCompare = true)]
    public List<int> IncludeMessageIDs { get; private set; }

    [DataMember]
    [ExtensionMember(IncludeInSearch = false, IncludeInProjection = true, IncludeInCompare = true)]
    public List<int> ExcludeMessageIDs { get; private set; }

    [DataMember]
    [ExtensionMember(IncludeInSearch = false, IncludeInProjection = true, IncludeInCompare = true)]
    public List<MessageType> IncludeMessageTypes { get; private set; }

    /// <summary>
    /// Only the two message text lists carry IncludeInSearch = true.
    /// </summary>
    [DataMember]
    [ExtensionMember(IncludeInSearch = true, IncludeInProjection = true, IncludeInCompare = true)]
    public List<String> IncludeMessageText { get; private set; }

    [DataMember]
    [ExtensionMember(IncludeInSearch = true, IncludeInProjection = true, IncludeInCompare = true)]
    public List<String> ExcludeMessageText { get; private set; }


    /// <summary>
    /// Only the constructor applies these field initializers, and InitializeDefaults leaves both
    /// flags alone. After deserialization they hold the serialized values, or false when a flag is
    /// absent from the data.
    /// </summary>
    [DataMember]
    [ExtensionMember(IncludeInSearch = false, IncludeInProjection = true, IncludeInCompare = true)]
    public bool IncludeAlertsOnly = true;

    [DataMember]
    [ExtensionMember(IncludeInSearch = false, IncludeInProjection = true, IncludeInCompare = true)]
    public bool UseRegularExpressions = false;


    /// <summary>
    /// Serialize and Deserialize form this class's string round trip, both going through
    /// SerializationUtility's data contract helpers.
    /// </summary>
    public string Serialize()
    {
        return SerializationUtility.DataContractSerialize(this);
    }

    public static NotificationAlertConfiguration Deserialize(string source)
    {
        return SerializationUtility.DataContractDeserialize<NotificationAlertConfiguration>(source);
    }


    public bool MatchesCategory(int value)
    {
        return Utility.CheckIncludeExcludeLists(IncludeCategories, ExcludeCategories, value);
    }

    public bool MatchesMessageID(int value)
    {
        return Utility.CheckIncludeExcludeLists(IncludeMessageIDs, ExcludeMessageIDs, value);
    }

    /// <summary>
    /// With no include entries, every type matches. Otherwise the type must be in the list, with
    /// two one-way aliases: Error also matches when Fail is listed, and Success also matches when
    /// Pass is listed, but a listed Error or Success does not match Fail or Pass.
    /// </summary>
    public bool MatchesMessageType(MessageType value)
    {
        if (IncludeMessageTypes.Count == 0)
        {
            // even with IncludeAlertsOnly set, if there are no include entries, it should always match.
            return true;
        }

        if (IncludeMessageTypes.Contains(value))
        {
            return true;
        }

        // some special cases to provide compatibility with prior alerts, replacing the old AlertType enum.

        if (value == MessageType.Error && IncludeMessageTypes.Contains(MessageType.Fail))
        {
            return true;
        }

        if (value == MessageType.Success && IncludeMessageTypes.Contains(MessageType.Pass))
        {
            return true;
        }

        // did not match anything
        return false;
    }

    /// <summary>
    /// Builds "Include: " followed by severity names, then "Category: " and "IDs: " groups
    /// separated by "; ". It then adds ". Exclude: " with the exclude category and ID groups. Item
    /// separators come from AppendString. The text lists and flags are not described. If only
    /// exclude lists are set, the result starts with "Exclude: " and no leading period; if none of
    /// these lists are set, it is an empty string.
    /// </summary>
    public string GetDescription()
    {
        var includeFields = new StringBuilder();
        var excludeFields = new StringBuilder();

        if (IncludeMessageTypes.Count > 0)
        {
            foreach (var messageType in IncludeMessageTypes)
            {
                includeFields.AppendString(Message.SeverityDescription(messageType), ", ");
            }
        }

        if (IncludeCategories.Count > 0)
        {
            if (includeFields.Length > 0)
            {
                includeFields.Append("; ");
            }

            includeFields.Append("Category: ");

            foreach (var category in IncludeCategories)
            {
                includeFields.AppendString(category.ToString(), ", ");
            }
        }

        if (IncludeMessageIDs.Count > 0)
        {
            if (includeFields.Length > 0)
            {
                includeFields.Append("; ");
            }

            includeFields.Append("IDs: ");

            foreach (var messageId in IncludeMessageIDs)
            {
                includeFields.AppendString(messageId.ToString(), ", ");
            }
        }


        // Build exclude fields.

        if (ExcludeCategories.Count > 0)
        {
            if (excludeFields.Length > 0)
            {
                excludeFields.Append("; ");
            }

            excludeFields.Append("Category: ");

            foreach (var category in ExcludeCategories)
            {
                excludeFields.AppendString(category.ToString(), ", ");
            }
        }

        if (ExcludeMessageIDs.Count > 0)
        {
            if (excludeFields.Length > 0)
            {
                excludeFields.Append("; ");
            }

            excludeFields.Append("IDs: ");

            foreach (var messageId in ExcludeMessageIDs)
            {
                excludeFields.AppendString(messageId.ToString(), ", ");
            }
        }

        var sb = new StringBuilder();

        if (includeFields.Length > 0)
        {
            sb.Append("Include: ");
            sb.Append(includeFields.ToString());
        }

        if (excludeFields.Length > 0)
        {
            if (sb.Length > 0)
            {
                sb.Append(". ");
            }

            sb.Append("Exclude: ");
            sb.Append(excludeFields.ToString());
        }

        return sb.ToString();
    }
}
