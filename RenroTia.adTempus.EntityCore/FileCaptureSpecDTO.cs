using System;
using System.Linq;
using RenroTia.adTempus.Shared;


namespace RenroTia.adTempus.EntityCore
{
  /// <summary>
  /// Data transfer object representing the fields of a 'FileCaptureSpec' 
  /// object.  Instances of this class are used to transfer state between
  /// workstation applications and the server or individual components of
  /// the application server.
  /// </summary>
  public class FileCaptureSpecDTO : ADTObjectDTO, System.Xml.Serialization.IXmlSerializable
  {
    #region Private member variables

    private string m_FileSpecification;

    /// <summary>
    /// Value indicating if the 'FileSpecification' field has been
    /// explicitly set.
    /// </summary>
    public bool FileSpecificationSet = false;

    private OutputCaptureOptions m_CaptureOptions;

    /// <summary>
    /// Value indicating if the 'CaptureOptions' field has been
    /// explicitly set.
    /// </summary>
    public bool CaptureOptionsSet = false;

    private bool m_IncludeSubdirectories;

    /// <summary>
    /// Value indicating if the 'IncludeSubdirectories' field has been
    /// explicitly set.
    /// </summary>
    public bool IncludeSubdirectoriesSet = false;


    #endregion

    #region Public properties

    /// <summary>
    /// The filespec of files to capture (i.e.: *.txt)
    /// </summary>
    public string FileSpecification
    {
      get { return m_FileSpecification; }
      set
      {
        m_FileSpecification = value;
        FileSpecificationSet = true;
      }
    }

    /// <summary>
    /// Which library options get applied to files matching the FileSpecification?
    /// </summary>
    public OutputCaptureOptions CaptureOptions
    {
      get { return m_CaptureOptions; }
      set
      {
        m_CaptureOptions = value;
        CaptureOptionsSet = true;
      }
    }

    /// <summary>
    /// Should subdirectories be searched for matching files?
    /// </summary>
    public bool IncludeSubdirectories
    {
      get { return m_IncludeSubdirectories; }
      set
      {
        m_IncludeSubdirectories = value;
        IncludeSubdirectoriesSet = true;
      }
    }


    #endregion

    #region Methods

    /// <summary>
    /// Parameterless constructor used for deserialization purposes.
    /// </summary>
    public FileCaptureSpecDTO()
    {
    }

    #endregion

    #region Utility methods

    public override string ClassKeyName
    {
      get
      {
        return "FileCaptureSpec";
      }
    }

    [System.Runtime.Serialization.IgnoreDataMember]
    [System.Xml.Serialization.XmlIgnore]
    public override ClassID CID
    {
      get
      {
        return ClassID.FileCaptureSpec;
      }
    }

    private FileCaptureActionDTO m_FileCaptureAction;

    /// <summary>
    /// Backing value for the 'FileCaptureAction' reference.
    /// </summary>
    public FileCaptureActionDTO FileCaptureAction
    {
      get
      {
        return m_FileCaptureAction;
      }
      set
      {
        m_FileCaptureAction = value;
        FileCaptureActionSet = true;
      }
    }

    /// <summary>
    /// Value indicating whether the 'FileCaptureAction' field has been set.
    /// </summary>
    public bool FileCaptureActionSet = false;


    private FileTriggerDTO m_FileTrigger;

    /// <summary>
    /// Backing value for the 'FileTrigger' reference.
    /// </summary>
    public FileTriggerDTO FileTrigger
    {
      get
      {
        return m_FileTrigger;
      }
      set
      {
        m_FileTrigger = value;
        FileTriggerSet = true;
      }
    }

    /// <summary>
    /// Value indicating whether the 'FileTrigger' field has been set.
    /// </summary>
    public bool FileTriggerSet = false;


    private NotificationActionDTO m_NotificationAction;

    /// <summary>
    /// Backing value for the 'NotificationAction' reference.
    /// </summary>
    public NotificationActionDTO NotificationAction
    {
      get
      {
        return m_NotificationAction;
      }
      set
      {
        m_NotificationAction = value;
        NotificationActionSet = true;
      }
    }

    /// <summary>
    /// Value indicating whether the 'NotificationAction' field has been set.
    /// </summary>
    public bool NotificationActionSet = false;


    private NotificationTaskDTO m_NotificationTask;

    /// <summary>
    /// Backing value for the 'NotificationTask' reference.
    /// </summary>
    public NotificationTaskDTO NotificationTask
    {
      get
      {
        return m_NotificationTask;
      }
      set
      {
        m_NotificationTask = value;
        NotificationTaskSet = true;
      }
    }

    /// <summary>
    /// Value indicating whether the 'NotificationTask' field has been set.
    /// </summary>
    public bool NotificationTaskSet = false;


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
      // The base class handles its own elements first, and a name it recognizes never reaches the
      // switch below.
      if (base.TryReadXml(context, reader))
        return true;

      switch (reader.LocalName)
      {
        case "FileSpecification":
          // The current property value is passed as the fallback, and the Set flag becomes true
          // whenever the element appears.
          m_FileSpecification = XmlUtil.ReadValue(reader, this.FileSpecification);
          FileSpecificationSet = true;
          return true;

        case "CaptureOptions":
          m_CaptureOptions = XmlUtil.ReadValue<OutputCaptureOptions>(reader, this.CaptureOptions);
          CaptureOptionsSet = true;
          return true;

        case "IncludeSubdirectories":
          m_IncludeSubdirectories = XmlUtil.ReadValue(reader, this.IncludeSubdirectories);
          IncludeSubdirectoriesSet = true;
          return true;


        case "FileCaptureAction":
          // ReadRelatedDTO fills both the reference and its Set flag through out parameters, so
          // whether the flag is set depends on that helper rather than being forced to true here.
          this.ReadRelatedDTO<FileCaptureActionDTO>(context, reader, "FileCaptureAction",
            out m_FileCaptureAction, out FileCaptureActionSet);
          return true;

        case "FileTrigger":
          this.ReadRelatedDTO<FileTriggerDTO>(context, reader, "FileTrigger",
            out m_FileTrigger, out FileTriggerSet);
          return true;

        case "NotificationAction":
          this.ReadRelatedDTO<NotificationActionDTO>(context, reader, "NotificationAction",
            out m_NotificationAction, out NotificationActionSet);
          return true;

        case "NotificationTask":
          this.ReadRelatedDTO<NotificationTaskDTO>(context, reader, "NotificationTask",
            out m_NotificationTask, out NotificationTaskSet);
          return true;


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
      // An object already written in this pass is emitted only as a "ref" attribute, which stops
      // infinite recursion through the back-references below, such as FileCaptureAction, whose
      // FilesToCapture holds this spec.
      if (context.WrittenObjects.Contains(this))
      {
        writer.WriteAttributeString("ref", UniqueID.ToString());
        return;
      }

      base.WriteXml(context, writer);
      // When the base class wrote this object as a reference only, the fields are skipped.
      if (IsReference)
        return;

      if (FileSpecificationSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "FileSpecification", FileSpecification);
      if (CaptureOptionsSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "CaptureOptions", CaptureOptions);
      if (IncludeSubdirectoriesSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "IncludeSubdirectories", IncludeSubdirectories);

      // Each back-reference is written only when its flag is set, so a reference assigned null is
      // still written and becomes distinguishable from one that was never assigned.
      if (FileCaptureActionSet)
        WriteRelatedDTO(context, writer, "FileCaptureAction", FileCaptureAction);
      if (FileTriggerSet)
        WriteRelatedDTO(context, writer, "FileTrigger", FileTrigger);
      if (NotificationActionSet)
        WriteRelatedDTO(context, writer, "NotificationAction", NotificationAction);
      if (NotificationTaskSet)
        WriteRelatedDTO(context, writer, "NotificationTask", NotificationTask);


      // Custom output always comes last, after every generated element.
      CustomWriteXml(context, writer);
    }

    #endregion
  }

}
