using System;
using System.Linq;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
  /// <summary>
  /// Data transfer object representing the fields of a 'FileCondition' 
  /// object.  Instances of this class are used to transfer state between
  /// workstation applications and the server or individual components of
  /// the application server.
  /// </summary>
  public class FileConditionDTO : ConditionDTO, System.Xml.Serialization.IXmlSerializable
  {
    #region Private member variables

    private FileConditionType m_ConditionType;

    /// <summary>
    /// Value indicating if the 'ConditionType' field has been
    /// explicitly set.
    /// </summary>
    public bool ConditionTypeSet = false;

    private string m_Filespec;

    /// <summary>
    /// Value indicating if the 'Filespec' field has been
    /// explicitly set.
    /// </summary>
    public bool FilespecSet = false;

    private FileConditionOptions m_Options;

    /// <summary>
    /// Value indicating if the 'Options' field has been
    /// explicitly set.
    /// </summary>
    public bool OptionsSet = false;


    #endregion

    #region Public properties

    /// <summary>
    /// Identifies what type of condition is being evaluated: existence,
    /// value-based, etc.
    /// </summary>
    public FileConditionType ConditionType
    {
      get { return m_ConditionType; }
      set
      {
        m_ConditionType = value;
        ConditionTypeSet = true;
      }
    }

    /// <summary>
    /// Identifies the filespec of the target file.
    /// </summary>
    public string Filespec
    {
      get { return m_Filespec; }
      set
      {
        m_Filespec = value;
        FilespecSet = true;
      }
    }

    /// <summary>
    /// Aribtrary options that may apply to one, some or all types of file condition.
    /// </summary>
    public FileConditionOptions Options
    {
      get { return m_Options; }
      set
      {
        m_Options = value;
        OptionsSet = true;
      }
    }


    #endregion

    #region Methods

    #endregion

    #region Utility methods

    /// <summary>
    /// Parameterless constructor used for deserialization purposes.
    /// </summary>
    public FileConditionDTO()
    {
    }

    public override string ClassKeyName
    {
      get
      {
        return "FileCondition";
      }
    }

    [System.Runtime.Serialization.IgnoreDataMember]
    [System.Xml.Serialization.XmlIgnore]
    public override ClassID CID
    {
      get
      {
        return ClassID.FileCondition;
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
      // Elements belonging to the base class are consumed there first, so they never reach the
      // switch.
      if (base.TryReadXml(context, reader))
        return true;

      switch (reader.LocalName)
      {
        case "ConditionType":
          m_ConditionType = XmlUtil.ReadValue<FileConditionType>(reader, this.ConditionType);
          ConditionTypeSet = true;
          return true;

        case "Filespec":
          m_Filespec = XmlUtil.ReadValue(reader, this.Filespec);
          FilespecSet = true;
          return true;

        // This "Options" element is FileConditionOptions, a different type from the Options
        // element in FileCaptureActionDTO, so the same element name is read differently depending
        // on the containing DTO.
        case "Options":
          m_Options = XmlUtil.ReadValue<FileConditionOptions>(reader, this.Options);
          OptionsSet = true;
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
      // An object that was already written in this pass produces only a "ref" attribute holding
      // its UniqueID, not its fields.
      if (context.WrittenObjects.Contains(this))
      {
        writer.WriteAttributeString("ref", UniqueID.ToString());
        return;
      }

      base.WriteXml(context, writer);
      if (IsReference)
        return;

      // Only fields whose flag is set are written, which keeps an unassigned enum default from
      // being sent as if it were an explicit choice.
      if (ConditionTypeSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "ConditionType", ConditionType);
      if (FilespecSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "Filespec", Filespec);
      if (OptionsSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "Options", Options);


      // Custom output follows every generated element.
      CustomWriteXml(context, writer);
    }

    #endregion
  }

}
