/*
 * Holds a file-operation task's fields as a data transfer object and moves them to and from XML,
 * on top of what TaskDTO carries. Each property setter raises a matching Set flag, and TryReadXml
 * raises the same flags for every element it consumes. WriteXml emits an element only for
 * properties whose flag is raised. The two encrypted strings also carry HasValue flags, which
 * their setters compute but which are taken as they stand from XML on read. Both methods defer to
 * the base class before handling their own elements and end with the CustomReadXml or
 * CustomWriteXml hook.
 */
using System;
using System.Xml;
using System.Runtime.Serialization;
using System.Xml.Serialization;
using System.Linq;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
	/// <summary>
	/// Data transfer class for task FileOperation.
	/// </summary>
	public class FileOperationTaskDTO : TaskDTO, IXmlSerializable
	{
	  /****************** Class Constructor **********************/

	  public FileOperationTaskDTO()
	    : base()
	  {
	  }

		/****************** Property-level Fields *******************/


		private string m_SerializedConfiguration;
		/// <summary>
		/// DTO version of table property "SerializedConfiguration".
		/// </summary>
    public bool SerializedConfigurationSet;
    /// <summary>
    /// The setter raises SerializedConfigurationSet even when null is assigned, so WriteXml still
    /// emits the element; every property with a Set flag below follows this pattern.
    /// </summary>
    public string SerializedConfiguration {
			get {	return m_SerializedConfiguration;	}
			set { m_SerializedConfiguration = value;	SerializedConfigurationSet = true; }
		}
				

		private string m_ConfigurationDescription;
		/// <summary>
		/// DTO version of table property "ConfigurationDescription".
		/// </summary>
    public bool ConfigurationDescriptionSet;
    public string ConfigurationDescription {
			get {	return m_ConfigurationDescription;	}
			set { m_ConfigurationDescription = value;	ConfigurationDescriptionSet = true; }
		}
				

		private string m_OperationType;
		/// <summary>
		/// DTO version of table property "OperationType".
		/// </summary>
    public bool OperationTypeSet;
    public string OperationType {
			get {	return m_OperationType;	}
			set { m_OperationType = value;	OperationTypeSet = true; }
		}
				

		private string m_EncryptedData1;
		/// <summary>
		/// DTO version of table property "EncryptedData1".
		/// </summary>
    public bool EncryptedData1Set;
    public bool EncryptedData1HasValue;
    /// <summary>
    /// One assignment updates three fields: the value, EncryptedData1Set, and
    /// EncryptedData1HasValue, which is false for both null and an empty string.
    /// </summary>
    public string EncryptedData1 {
			get {	return m_EncryptedData1;	}
			set { 
				m_EncryptedData1 = value;	EncryptedData1Set = true;	EncryptedData1HasValue = !String.IsNullOrEmpty(value);
			}
		}
				

		private string m_EncryptedData2;
		/// <summary>
		/// DTO version of table property "EncryptedData2".
		/// </summary>
    public bool EncryptedData2Set;
    public bool EncryptedData2HasValue;
    public string EncryptedData2 {
			get {	return m_EncryptedData2;	}
			set { 
				m_EncryptedData2 = value;	EncryptedData2Set = true;	EncryptedData2HasValue = !String.IsNullOrEmpty(value);
			}
		}
				

		/****************** Class Key Fields *******************/


		#region ClassKey overrides
		
		/// <summary>
		/// This class is uniquely identified by class "FileOperationTask".
		/// </summary>
		public override string ClassKeyName
		{
		  get { return "FileOperationTask"; }
		}
		
		/// <summary>
		/// These attributes keep CID out of DataContract and XmlSerializer output, so its value
		/// always comes from this override.
		/// </summary>
		[IgnoreDataMember]
		[XmlIgnore]
		public override ClassID CID 
		{ 
			get { return Shared.ClassID.FileOperationTask; }
		}
		#endregion

		/****************** Relationship Fields *******************/

		private FileServiceProviderDTO m_SourceServiceProvider;
		/// <summary>
		/// DTO version of property "SourceServiceProvider" related to class "FileServiceProvider" via foreign key "SourceServiceProvider".
		/// </summary>
		public bool SourceServiceProviderSet;
		public FileServiceProviderDTO SourceServiceProvider 
		{
		  get { return m_SourceServiceProvider; }
		  set { m_SourceServiceProvider = value;  SourceServiceProviderSet = true; }
		}


		private FileServiceProviderDTO m_TargetServiceProvider;
		/// <summary>
		/// DTO version of property "TargetServiceProvider" related to class "FileServiceProvider" via foreign key "TargetServiceProvider".
		/// </summary>
		public bool TargetServiceProviderSet;
		public FileServiceProviderDTO TargetServiceProvider 
		{
		  get { return m_TargetServiceProvider; }
		  set { m_TargetServiceProvider = value;  TargetServiceProviderSet = true; }
		}


		/// <summary>
		/// Attempts to read the element and set the appropriate property value.
		/// </summary>
		protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
		{
		  // Elements the base class recognizes are consumed there, and a true result ends the call
		  // before any case below is tried.
		  if (base.TryReadXml(context, reader)) { return true;}

			switch (reader.LocalName) {

				case "SerializedConfiguration" :
					// The backing field is assigned directly, bypassing the setter, so the Set
					// flag is raised by hand on the next line; each case below does the same.
					m_SerializedConfiguration = XmlUtil.ReadValue(reader, m_SerializedConfiguration);
					SerializedConfigurationSet = true;
					break;

				case "ConfigurationDescription" :
					m_ConfigurationDescription = XmlUtil.ReadValue(reader, m_ConfigurationDescription);
					ConfigurationDescriptionSet = true;
					break;

				case "OperationType" :
					m_OperationType = XmlUtil.ReadValue(reader, m_OperationType);
					OperationTypeSet = true;
					break;

				case "EncryptedData1" :
					// Unlike the property setter, this path leaves EncryptedData1HasValue
					// untouched, so that flag depends only on its own element, whichever order the
					// two arrive in.
					m_EncryptedData1 = XmlUtil.ReadValue(reader, m_EncryptedData1);
					EncryptedData1Set = true;
					break;

				case "EncryptedData1HasValue" :
					EncryptedData1HasValue = XmlUtil.ReadValue(reader, false);
					break;

				case "EncryptedData2" :
					m_EncryptedData2 = XmlUtil.ReadValue(reader, m_EncryptedData2);
					EncryptedData2Set = true;
					break;

				case "EncryptedData2HasValue" :
					EncryptedData2HasValue = XmlUtil.ReadValue(reader, false);
					break;


				case "SourceServiceProvider" :
					ReadRelatedDTO<FileServiceProviderDTO>(context, reader, "SourceServiceProvider", out m_SourceServiceProvider, out SourceServiceProviderSet);
					break;

				case "TargetServiceProvider" :
					ReadRelatedDTO<FileServiceProviderDTO>(context, reader, "TargetServiceProvider", out m_TargetServiceProvider, out TargetServiceProviderSet);
					break;

		    // Any unlisted element name goes to CustomReadXml, and its result is returned
		    // unchanged, so that hook alone decides whether an unknown element counts as handled.
		    default:
		      return CustomReadXml(context, reader);
			}
			return true;
		}

    /// <summary>
    /// Writes all the DTO's XML content to the specified writer.
    /// </summary>
    public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
    {
      // An object already in context.WrittenObjects is emitted only as a ref attribute holding its
      // UniqueID, and none of its elements are written again.
      if (context.WrittenObjects.Contains(this))
      {
        writer.WriteAttributeString("ref", UniqueID.ToString());
        return;
      }

      base.WriteXml(context, writer);
      
      // For a reference object only the base content is kept, and none of this class's elements
      // appear.
      if (this.IsReference) { return; }


			if (SerializedConfigurationSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "SerializedConfiguration", SerializedConfiguration);}

			if (ConfigurationDescriptionSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "ConfigurationDescription", ConfigurationDescription);}

			if (OperationTypeSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "OperationType", OperationType);}

			if (EncryptedData1Set) { XmlUtil.WriteValue(writer, TargetDTOVersion, "EncryptedData1", EncryptedData1);}

			// The HasValue flags are written with no Set check, so they appear in every full
			// write, even when EncryptedData1 itself is left out.
			XmlUtil.WriteValue(writer, TargetDTOVersion, "EncryptedData1HasValue", EncryptedData1HasValue);

			if (EncryptedData2Set) { XmlUtil.WriteValue(writer, TargetDTOVersion, "EncryptedData2", EncryptedData2);}

			XmlUtil.WriteValue(writer, TargetDTOVersion, "EncryptedData2HasValue", EncryptedData2HasValue);


			if (SourceServiceProviderSet) { WriteRelatedDTO(context, writer, "SourceServiceProvider", SourceServiceProvider); }

			if (TargetServiceProviderSet) { WriteRelatedDTO(context, writer, "TargetServiceProvider", TargetServiceProvider); }

			// CustomWriteXml runs last, so anything it adds follows every generated element.
			CustomWriteXml(context, writer);
    }
	}
}
