using System;
using System.Linq;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
  /// <summary>
  /// Data transfer object representing the fields of a 'FileCaptureAction' 
  /// object.  Instances of this class are used to transfer state between
  /// workstation applications and the server or individual components of
  /// the application server.
  /// </summary>
  public class FileCaptureActionDTO : ResponseActionDTO, System.Xml.Serialization.IXmlSerializable
  {
    #region Private member variables

    private OutputCaptureOptions m_Options;

    /// <summary>
    /// Value indicating if the 'Options' field has been
    /// explicitly set.
    /// </summary>
    public bool OptionsSet = false;

    private string m_NotificationSubject;

    /// <summary>
    /// Value indicating if the 'NotificationSubject' field has been
    /// explicitly set.
    /// </summary>
    public bool NotificationSubjectSet = false;

    private string m_NotificationMessage;

    /// <summary>
    /// Value indicating if the 'NotificationMessage' field has been
    /// explicitly set.
    /// </summary>
    public bool NotificationMessageSet = false;

    private int m_Severity;

    /// <summary>
    /// Value indicating if the 'Severity' field has been
    /// explicitly set.
    /// </summary>
    public bool SeveritySet = false;

    private bool m_SendConsoleOutput;

    /// <summary>
    /// Value indicating if the 'SendConsoleOutput' field has been
    /// explicitly set.
    /// </summary>
    public bool SendConsoleOutputSet = false;

    private string m_FromName;

    /// <summary>
    /// Value indicating if the 'FromName' field has been
    /// explicitly set.
    /// </summary>
    public bool FromNameSet = false;

    private string m_FromAddress;

    /// <summary>
    /// Value indicating if the 'FromAddress' field has been
    /// explicitly set.
    /// </summary>
    public bool FromAddressSet = false;

    private string m_AdditionalHeaders;

    /// <summary>
    /// Value indicating if the 'AdditionalHeaders' field has been
    /// explicitly set.
    /// </summary>
    public bool AdditionalHeadersSet = false;

    private MessageAddressMode m_MessageAddressMode;

    /// <summary>
    /// Value indicating if the 'MessageAddressMode' field has been
    /// explicitly set.
    /// </summary>
    public bool MessageAddressModeSet = false;

    private DTOCollection<NotificationRecipientDTO> m_Recipients;

    /// <summary>
    /// Value indicating if the 'Recipients' collection has been
    /// explicitly set.
    /// </summary>
    public bool RecipientsSet = false;

    private DTOCollection<FileCaptureSpecDTO> m_FilesToCapture;

    /// <summary>
    /// Value indicating if the 'FilesToCapture' collection has been
    /// explicitly set.
    /// </summary>
    public bool FilesToCaptureSet = false;

    #endregion

    #region Public properties

    /// <summary>
    /// Defines how the module should process the output
    /// captured from this action.
    /// </summary>
    public OutputCaptureOptions Options
    {
      get { return m_Options; }
      // Every property setter also raises its Set flag, even when it assigns null or the same
      // value, because the flag alone decides whether WriteXml emits the field.
      set
      {
        m_Options = value;
        OptionsSet = true;
      }
    }

    /// <summary>
    /// The subject title of the email notification, if sent.
    /// </summary>
    public string NotificationSubject
    {
      get { return m_NotificationSubject; }
      set
      {
        m_NotificationSubject = value;
        NotificationSubjectSet = true;
      }
    }

    /// <summary>
    /// The text of the message to be sent in the email notification.
    /// </summary>
    public string NotificationMessage
    {
      get { return m_NotificationMessage; }
      set
      {
        m_NotificationMessage = value;
        NotificationMessageSet = true;
      }
    }

    /// <summary>
    /// The severity level of the message (affects message icons, which in turn
    /// affects how the message will look when displayed - usually in a console
    /// wall or HTML formatted email).
    /// </summary>
    public int Severity
    {
      get { return m_Severity; }
      set
      {
        m_Severity = value;
        SeveritySet = true;
      }
    }

    /// <summary>
    /// If true, the console output captured by this task will
    /// be included in the notification message.
    /// </summary>
    public bool SendConsoleOutput
    {
      get { return m_SendConsoleOutput; }
      set
      {
        m_SendConsoleOutput = value;
        SendConsoleOutputSet = true;
      }
    }

    /// <summary>
    /// The display name for the From address, if used.
    /// </summary>
    public string FromName
    {
      get { return m_FromName; }
      set
      {
        m_FromName = value;
        FromNameSet = true;
      }
    }

    /// <summary>
    /// The email address of the sender, for sending email
    /// notifications.  If this is null or empty, the address
    /// specified in the system settings will be used.
    /// </summary>
    public string FromAddress
    {
      get { return m_FromAddress; }
      set
      {
        m_FromAddress = value;
        FromAddressSet = true;
      }
    }

    /// <summary>
    /// Any additional email header fields to be included when
    /// sending a notification.  If empty or null, the headers
    /// specified in the system settings will be used.  Otherwise,
    /// the default settings will be ignored in favor of these.
    /// </summary>
    public string AdditionalHeaders
    {
      get { return m_AdditionalHeaders; }
      set
      {
        m_AdditionalHeaders = value;
        AdditionalHeadersSet = true;
      }
    }

    /// <summary>
    /// Indicates how the list of notification recipients should be
    /// interpreted.  When using "To CC BCC" mode, all users selected
    /// need to have a real email address listed.
    /// </summary>
    public MessageAddressMode MessageAddressMode
    {
      get { return m_MessageAddressMode; }
      set
      {
        m_MessageAddressMode = value;
        MessageAddressModeSet = true;
      }
    }


    #endregion

    #region Methods

    /// <summary>
    /// Parameterless constructor used for deserialization purposes.
    /// </summary>
    public FileCaptureActionDTO()
    {
    }

    #endregion

    #region Utility methods

    /// <summary>
    /// This key and CID identify the concrete type and must stay consistent with
    /// ClassID.FileCaptureAction.
    /// </summary>
    public override string ClassKeyName
    {
      get
      {
        return "FileCaptureAction";
      }
    }

    [System.Runtime.Serialization.IgnoreDataMember]
    [System.Xml.Serialization.XmlIgnore]
    public override ClassID CID
    {
      get
      {
        return ClassID.FileCaptureAction;
      }
    }

    /// <summary>
    /// Contains a collection of recipients, some of which will
    /// only receive the notification under certain circumstance.
    /// </summary>
    public DTOCollection<NotificationRecipientDTO> Recipients
    {
      get
      {
        // Reading Recipients when it is null creates an empty collection and marks it as set, so
        // merely reading this property makes WriteXml emit a Recipients element, even an empty
        // one.
        if (m_Recipients == null)
        {
          m_Recipients = new DTOCollection<NotificationRecipientDTO>();
          RecipientsSet = true;
        }
        return m_Recipients;
      }
      set
      {
        m_Recipients = value;
        RecipientsSet = true;
      }

    }

    /// <summary>
    /// Collection of FileCaptureSpec objects containing information about the
    /// types of files to be captured by this action.
    /// </summary>
    public DTOCollection<FileCaptureSpecDTO> FilesToCapture
    {
      get
      {
        // As with Recipients, reading this property when it is null creates an empty collection
        // and sets FilesToCaptureSet, so a later write will include FilesToCapture.
        if (m_FilesToCapture == null)
        {
          m_FilesToCapture = new DTOCollection<FileCaptureSpecDTO>();
          FilesToCaptureSet = true;
        }
        return m_FilesToCapture;
      }
      set
      {
        m_FilesToCapture = value;
        FilesToCaptureSet = true;
      }
    }

    /// <summary>
    /// Attempts to handle the reading of the specified XML element.
    /// </summary>
    /// <param name="reader">The <see cref="System.Xml.XmlReader"/> from which to
    /// read the serialized data.</param>
    /// <returns>
    /// false if the element was unexpected, true otherwise.
    /// </returns>
    protected override bool TryReadXml(DTOSerializationContext context, System.Xml.XmlReader reader)
    {
      // The base class gets the first chance at each element, so an element name it already
      // handles can never reach the cases below, even if one is added here with the same name.
      if (base.TryReadXml(context, reader))
        return true;

      switch (reader.LocalName)
      {
        case "Options":
          // The current value is passed as the fallback for ReadValue, and OptionsSet becomes true
          // whenever the element is present, whatever value was read.
          m_Options = XmlUtil.ReadValue<OutputCaptureOptions>(reader, this.Options);
          OptionsSet = true;
          return true;

        case "NotificationSubject":
          m_NotificationSubject = XmlUtil.ReadValue(reader, this.NotificationSubject);
          NotificationSubjectSet = true;
          return true;

        case "NotificationMessage":
          m_NotificationMessage = XmlUtil.ReadValue(reader, this.NotificationMessage);
          NotificationMessageSet = true;
          return true;

        case "Severity":
          m_Severity = XmlUtil.ReadValue(reader, this.Severity);
          SeveritySet = true;
          return true;

        case "SendConsoleOutput":
          m_SendConsoleOutput = XmlUtil.ReadValue(reader, this.SendConsoleOutput);
          SendConsoleOutputSet = true;
          return true;

        case "FromName":
          m_FromName = XmlUtil.ReadValue(reader, this.FromName);
          FromNameSet = true;
          return true;

        case "FromAddress":
          m_FromAddress = XmlUtil.ReadValue(reader, this.FromAddress);
          FromAddressSet = true;
          return true;

        case "AdditionalHeaders":
          m_AdditionalHeaders = XmlUtil.ReadValue(reader, this.AdditionalHeaders);
          AdditionalHeadersSet = true;
          return true;

        case "MessageAddressMode":
          m_MessageAddressMode = XmlUtil.ReadValue<MessageAddressMode>(reader, this.MessageAddressMode);
          MessageAddressModeSet = true;
          return true;


        case "Recipients":
          // The helper assigns both the collection and its Set flag through out parameters, so the
          // flag follows whatever the XML contained rather than being forced to true as in the
          // scalar cases.
          this.ReadRelatedCollection(context, reader, "Recipients", out m_Recipients, out RecipientsSet);
          return true;

        case "FilesToCapture":
          this.ReadRelatedCollection(context, reader, "FilesToCapture", out m_FilesToCapture, out FilesToCaptureSet);
          return true;


        // Elements not known here or in the base class go to CustomReadXml, whose result becomes
        // the return value, so false still marks the element as unexpected.
        default:
          return CustomReadXml(context, reader);
      }
    }

    /// <summary>
    /// Writes the object to XML representation.
    /// </summary>
    /// <param name="writer">The <see cref="System.Xml.XmlWriter"/> to which the
    /// serialized data should be written.</param>
    public override void WriteXml(DTOSerializationContext context, System.Xml.XmlWriter writer)
    {
      // An object already written in this serialization pass is emitted only as a "ref" attribute
      // carrying its UniqueID, so shared or cyclic references, such as a capture spec pointing
      // back to this action, do not recurse or duplicate the object.
      if (context.WrittenObjects.Contains(this))
      {
        writer.WriteAttributeString("ref", UniqueID.ToString());
        return;
      }

      base.WriteXml(context, writer);
      // When the base class has written this object as a reference only, none of the fields below
      // are written.
      if (IsReference)
        return;

      // Each field is written only when its Set flag is true, so a default value such as 0 or
      // false that was never assigned is omitted, and the receiver can tell it apart from a value
      // that was explicitly set.
      if (OptionsSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "Options", Options);
      if (NotificationSubjectSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "NotificationSubject", NotificationSubject);
      if (NotificationMessageSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "NotificationMessage", NotificationMessage);
      if (SeveritySet) XmlUtil.WriteValue(writer, TargetDTOVersion, "Severity", Severity);
      if (SendConsoleOutputSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "SendConsoleOutput", SendConsoleOutput);
      if (FromNameSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "FromName", FromName);
      if (FromAddressSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "FromAddress", FromAddress);
      if (AdditionalHeadersSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "AdditionalHeaders", AdditionalHeaders);
      if (MessageAddressModeSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "MessageAddressMode", MessageAddressMode);

      // Recipients is read through the property here, and that getter would create an empty
      // collection if the field were null.
      if (RecipientsSet)
        this.WriteRelatedCollection(context, writer, "Recipients", this.Recipients);

      if (FilesToCaptureSet)
        this.WriteRelatedCollection(context, writer, "FilesToCapture", this.FilesToCapture);

      // CustomWriteXml runs after every known field, so custom output always follows the generated
      // elements.
      CustomWriteXml(context, writer);
    }

    #endregion
  }

}
