using System;
using System.Xml;
using System.Runtime.Serialization;
using System.Xml.Serialization;
using System.Linq;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
	/// <summary>
	/// Data transfer class for trigger File.
	/// </summary>
	public class FileTriggerDTO : TriggerDTO, IXmlSerializable
	{
	  /****************** Class Constructor **********************/

	  public FileTriggerDTO()
	    : base()
	  {
	  }

		/****************** Property-level Fields *******************/


		private FileTriggerOptions m_TriggerOptions;
		/// <summary>
		/// DTO version of table property "TriggerOptions".
		/// </summary>
    public bool TriggerOptionsSet;
    public FileTriggerOptions TriggerOptions {
			get {	return m_TriggerOptions;	}
			// Assigning the enum marks it as set even when the value equals the default.
			set { m_TriggerOptions = value;	TriggerOptionsSet = true; }
		}
				

		private string m_ExcludeFilesList;
		/// <summary>
		/// DTO version of table property "ExcludeFilesList".
		/// </summary>
    public bool ExcludeFilesListSet;
    public string ExcludeFilesList {
			get {	return m_ExcludeFilesList;	}
			set { m_ExcludeFilesList = value;	ExcludeFilesListSet = true; }
		}
				

		private int m_TriggerDelay;
		/// <summary>
		/// DTO version of table property "TriggerDelay".
		/// </summary>
    public bool TriggerDelaySet;
    /// <summary>
    /// TriggerDelay and PollingInterval are plain ints, so 0 cannot be told apart from "not set" by
    /// value alone; only the Set flag tells the writer whether to send it.
    /// </summary>
    public int TriggerDelay {
			get {	return m_TriggerDelay;	}
			set { m_TriggerDelay = value;	TriggerDelaySet = true; }
		}
				

		private int m_PollingInterval;
		/// <summary>
		/// DTO version of table property "PollingInterval".
		/// </summary>
    public bool PollingIntervalSet;
    public int PollingInterval {
			get {	return m_PollingInterval;	}
			set { m_PollingInterval = value;	PollingIntervalSet = true; }
		}
				

		/****************** Class Key Fields *******************/


		#region ClassKey overrides
		
		/// <summary>
		/// This class is uniquely identified by class "FileTrigger".
		/// </summary>
		public override string ClassKeyName
		{
		  get { return "FileTrigger"; }
		}
		
		[IgnoreDataMember]
		[XmlIgnore]
		public override ClassID CID 
		{ 
			get { return Shared.ClassID.FileTrigger; }
		}
		#endregion

		/****************** Relationship Fields *******************/

		/// <summary>
		/// DTO version of one-to-many relationship "Files-FileCaptureSpec" via foreign key "TriggerOID".
		/// </summary>
		public bool FilesSet;
		private DTOCollection<FileCaptureSpecDTO> m_Files;
		public DTOCollection<FileCaptureSpecDTO> Files
		{
		  get 
		  { 
		    // Reading Files lazily creates an empty collection and sets FilesSet, so merely
		    // reading the property causes an empty "Files" element to be written later.
		    if (m_Files == null) 
		    { 
		      m_Files = new DTOCollection<FileCaptureSpecDTO>();

		      FilesSet = true;
		    }
		    return m_Files; 
		  }
		  // Assigning null is allowed and marks the relationship as set; the next read of the
		  // property then replaces it with a new empty collection.
		  set { m_Files = value; FilesSet = true; }
		}


		private FileServiceProviderDTO m_FileServiceProvider;
		/// <summary>
		/// DTO version of property "FileServiceProvider" related to class "FileServiceProvider" via foreign key "FileServiceProvider".
		/// </summary>
		public bool FileServiceProviderSet;
		public FileServiceProviderDTO FileServiceProvider 
		{
		  get { return m_FileServiceProvider; }
		  set { m_FileServiceProvider = value;  FileServiceProviderSet = true; }
		}


		/// <summary>
		/// Attempts to read the element and set the appropriate property value.
		/// </summary>
		protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
		{
		  if (base.TryReadXml(context, reader)) { return true;}

			switch (reader.LocalName) {

				case "TriggerOptions" :
					m_TriggerOptions = XmlUtil.ReadValue<FileTriggerOptions>(reader, m_TriggerOptions);
					TriggerOptionsSet = true;
					break;

				case "ExcludeFilesList" :
					m_ExcludeFilesList = XmlUtil.ReadValue(reader, m_ExcludeFilesList);
					ExcludeFilesListSet = true;
					break;

				case "TriggerDelay" :
					m_TriggerDelay = XmlUtil.ReadValue(reader, m_TriggerDelay);
					TriggerDelaySet = true;
					break;

				case "PollingInterval" :
					m_PollingInterval = XmlUtil.ReadValue(reader, m_PollingInterval);
					PollingIntervalSet = true;
					break;


				case "FileServiceProvider" :
					ReadRelatedDTO<FileServiceProviderDTO>(context, reader, "FileServiceProvider", out m_FileServiceProvider, out FileServiceProviderSet);
					break;

				case "Files" :
					// ReadRelatedCollection fills both the backing field and FilesSet, so it
					// bypasses the lazy creation done in the getter.
					ReadRelatedCollection(context, reader, "Files", out m_Files, out FilesSet);
					break;
				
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
      if (context.WrittenObjects.Contains(this))
      {
        writer.WriteAttributeString("ref", UniqueID.ToString());
        return;
      }

      base.WriteXml(context, writer);
      
      if (this.IsReference) { return; }


			if (TriggerOptionsSet) { XmlUtil.WriteValue<FileTriggerOptions>(writer, TargetDTOVersion, "TriggerOptions", TriggerOptions);}

			if (ExcludeFilesListSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "ExcludeFilesList", ExcludeFilesList);}

			if (TriggerDelaySet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "TriggerDelay", TriggerDelay);}

			if (PollingIntervalSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "PollingInterval", PollingInterval);}


			if (FileServiceProviderSet) { WriteRelatedDTO(context, writer, "FileServiceProvider", FileServiceProvider); }

			// This goes through the Files getter, but because FilesSet is true the collection is
			// not freshly created here unless it had been assigned null.
			if (FilesSet) { WriteRelatedCollection(context, writer, "Files", Files); }
			CustomWriteXml(context, writer);
    }
	}
}
