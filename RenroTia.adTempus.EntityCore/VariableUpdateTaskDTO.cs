/*
 * Defines three data-transfer classes, a variable-update task, a web-request task and a WMI
 * trigger, plus a generic list of such objects that reads and writes itself as XML. Each DTO pairs
 * every private backing field with a public "...Set" flag that its property setter raises, so
 * WriteXml emits only members that were assigned, and TryReadXml raises the same flag when the
 * matching element is read. Reading tries the base class first, then switches on the element's
 * local name, then falls back to CustomReadXml. Writing emits a "ref" attribute for objects the
 * context has already written, otherwise base content, set members, related child DTOs and finally
 * CustomWriteXml, while DTOCollection wraps each item in an element named by its ClassKeyName and
 * passes one DTOSerializationContext through all items.
 */
using System;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;
using System.Runtime.Serialization;
using System.Collections.Generic;

using RenroTia.adTempus.Resources.Properties;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
    /// <summary>
    /// Carries a target variable name, a new value, an increment amount with its DayTimeInterval
    /// unit, an update type and scope, and one related ADTObjectDTO, on top of what TaskDTO holds.
    /// </summary>
    [Serializable()]
    public class VariableUpdateTaskDTO : TaskDTO
    {
        private string m_TargetVariable;
        /// <summary>
        /// Starts false and becomes true through the setter or TryReadXml; WriteXml skips the
        /// element while it is false, so an explicitly assigned null still reaches
        /// XmlUtil.WriteValue while an unassigned one is omitted.
        /// </summary>
        public bool TargetVariableSet = false;

        private string m_NewValue;
        public bool NewValueSet = false;

        /// <summary>
        /// Defaults to 0; the separate flag lets a deliberately assigned 0 be told apart from a
        /// value never assigned.
        /// </summary>
        private int m_IncrementBy;
        public bool IncrementBySet = false;

        private DayTimeInterval  m_IncrementType;
        public bool IncrementTypeSet = false;

        private RenroTia.adTempus.Shared.VariableUpdateType  m_UpdateType;
        public bool UpdateTypeSet = false;

        private RenroTia.adTempus.Shared.VariableUpdateScope  m_UpdateScope;
        public bool UpdateScopeSet = false;

        /// <summary>
        /// All "...Set" flags start false, so a fresh instance writes none of its own member
        /// elements until properties are assigned or read from XML.
        /// </summary>
        public VariableUpdateTaskDTO()
            : base()
        {
        }


		public String TargetVariable
		{
			 get { return m_TargetVariable;  }
			 // The flag is raised on every assignment, even when the value is unchanged or null.
			 set { m_TargetVariable = value; TargetVariableSet = true;}
		}
		
		public String NewValue
		{
			 get { return m_NewValue;  }
			 set { m_NewValue = value; NewValueSet = true;}
		}
		
		public int IncrementBy
		{
			 get { return m_IncrementBy;  }
			 set { m_IncrementBy = value; IncrementBySet = true;}
		}
		
		public DayTimeInterval IncrementType
		{
			 get { return m_IncrementType;  }
			 set { m_IncrementType = value; IncrementTypeSet = true;}
		}
		
		public RenroTia.adTempus.Shared.VariableUpdateType UpdateType
		{
			 get { return m_UpdateType;  }
			 set { m_UpdateType = value; UpdateTypeSet = true;}
		}
		
		public RenroTia.adTempus.Shared.VariableUpdateScope UpdateScope
		{
			 get { return m_UpdateScope;  }
			 set { m_UpdateScope = value; UpdateScopeSet = true;}
		}


        /// <summary>
        /// DTOCollection.WriteXml uses this key as the element name wrapping the item, so changing
        /// it changes the XML written for every collection holding this type.
        /// </summary>
        public override string ClassKeyName
        {
            get {return "VariableUpdateTask";}
        }

        /// <summary>
        /// Excluded from both XML and data-contract serialization; the value is fixed per class
        /// rather than stored.
        /// </summary>
        [IgnoreDataMember()]
        [XmlIgnore()]
        public override ClassID CID
        {
            get {return ClassID.VariableUpdateTask;}
        }

        #region Relationship properties

        /// <summary>
        /// Relationship: Variable Update Target Object
        /// 
        /// Backing variable for the 'TargetObject' child DTO object member.
        /// </summary>
        private ADTObjectDTO m_TargetObject;
        /// <summary>
        /// Raised by the setter, or assigned through the out parameter of ReadRelatedDTO when the
        /// object is read from XML.
        /// </summary>
        public bool TargetObjectSet = false;
        
        /// <summary>
        /// Relationship: Variable Update Target Object
        ///
        /// Exposes access to the 'TargetObject' child DTO object member.
        /// </summary>
        public ADTObjectDTO TargetObject
        {
            get {return m_TargetObject;}
            set
            {
                m_TargetObject = value;
                TargetObjectSet = true;
            }
        }
		#endregion Relationship properties


        #region XML serialization methods

        /// <summary>
        /// XML reader - processes extended attributes
        /// </summary>
        /// <param name="reader">The XmlReader used to read the attribute</param>
        /// <returns>Boolean value indicating whether the attribute was successfully processed</returns>
        protected override Boolean TryReadXml(DTOSerializationContext context, XmlReader reader)
        {
            // The base class gets the first chance at every element, so a name it handles never
            // reaches the switch below even if this class also lists it.
            if (base.TryReadXml(context, reader))
            {
                return true;
            }
            
            switch (reader.LocalName)
            {
				case "TargetVariable":
					// Assigns the backing field and raises the flag directly, which has the same
					// effect as going through the property setter.
					m_TargetVariable = XmlUtil.ReadValue(reader, this.TargetVariable);
					TargetVariableSet = true;
					return true;
				case "NewValue":
					m_NewValue = XmlUtil.ReadValue(reader, this.NewValue);
					NewValueSet = true;
					return true;
				case "IncrementBy":
					m_IncrementBy = XmlUtil.ReadValue(reader, this.IncrementBy);
					IncrementBySet = true;
					return true;
				case "IncrementType":
					// The generic overload is called with an explicit type argument for
					// DayTimeInterval, and likewise for the two Shared types below.
					m_IncrementType = XmlUtil.ReadValue<DayTimeInterval>(reader, this.IncrementType);
					IncrementTypeSet = true;
					return true;
				case "UpdateType":
					m_UpdateType = XmlUtil.ReadValue<RenroTia.adTempus.Shared.VariableUpdateType>(reader, this.UpdateType);
					UpdateTypeSet = true;
					return true;
				case "UpdateScope":
					m_UpdateScope = XmlUtil.ReadValue<RenroTia.adTempus.Shared.VariableUpdateScope>(reader, this.UpdateScope);
					UpdateScopeSet = true;
					return true;

            	case "TargetObject":
            	    // Both the backing field and its flag are filled through out parameters, so
            	    // the flag takes whatever ReadRelatedDTO reports rather than being forced to
            	    // true here.
            	    ReadRelatedDTO<ADTObjectDTO>(context, reader, "TargetObject", out m_TargetObject, out TargetObjectSet);
	                return true;

                default :
                    // Element names not listed go to CustomReadXml, and its result becomes the
                    // return value that tells the caller whether the element was handled.
                    return CustomReadXml(context, reader);
            }
        }

        public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
        {
            // An object already recorded in this context's WrittenObjects is written only as a
            // "ref" attribute holding its UniqueID, and the method returns before any member
            // elements.
            if (context.WrittenObjects.Contains(this))
            {
                writer.WriteAttributeString("ref", this.UniqueID.ToString());
                return;
            }

            // Base content is written before this class's members; afterwards, when IsReference is
            // true, none of the members below are written.
            base.WriteXml(context, writer);
            if (IsReference) { return; }
            if (TargetVariableSet)
            {
                // Every member write passes TargetDTOVersion, so each value is written for the DTO
                // version the target expects.
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "TargetVariable", this.TargetVariable);
            }
            if (NewValueSet)
            {
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "NewValue", this.NewValue);
            }
            if (IncrementBySet)
            {
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "IncrementBy", this.IncrementBy);
            }
            if (IncrementTypeSet)
            {
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "IncrementType", this.IncrementType);
            }
            if (UpdateTypeSet)
            {
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "UpdateType", this.UpdateType);
            }
            if (UpdateScopeSet)
            {
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "UpdateScope", this.UpdateScope);
            }
            // The related object is written after all scalar members, and CustomWriteXml always
            // runs last for non-reference objects.
            if (this.TargetObjectSet)
            {
                WriteRelatedDTO(context, writer, "TargetObject", TargetObject);
            }
            
            CustomWriteXml(context, writer);
        }



        #endregion
    }

	
	/// <summary>
	/// Carries a request URL, a flag for saving the response as a captured file, a save location,
	/// request method and body, a nullable maximum run time, and one related CredentialProfileDTO.
	/// </summary>
	[Serializable()]
	public class WebRequestTaskDTO : TaskDTO
    {
        private string m_RequestURL;
        public bool RequestURLSet = false;

        /// <summary>
        /// Defaults to false; SaveAsCapturedFileSet distinguishes an assigned false from one never
        /// assigned.
        /// </summary>
        private bool m_SaveAsCapturedFile;
        public bool SaveAsCapturedFileSet = false;

        private string m_SaveToLocation;
        public bool SaveToLocationSet = false;

        private string m_RequestMethod;
        public bool RequestMethodSet = false;

        private string m_RequestBody;
        public bool RequestBodySet = false;

        /// <summary>
        /// Nullable, so three states are possible: unassigned (flag false, nothing written),
        /// assigned null (flag true, null passed to WriteValue), and assigned a number.
        /// </summary>
        private int? m_MaxRunTime;
        public bool MaxRunTimeSet = false;

        public WebRequestTaskDTO()
            : base()
        {
        }


		public String RequestURL
		{
			 get { return m_RequestURL;  }
			 set { m_RequestURL = value; RequestURLSet = true;}
		}
		
		public Boolean SaveAsCapturedFile
		{
			 get { return m_SaveAsCapturedFile;  }
			 set { m_SaveAsCapturedFile = value; SaveAsCapturedFileSet = true;}
		}
		
		public String SaveToLocation
		{
			 get { return m_SaveToLocation;  }
			 set { m_SaveToLocation = value; SaveToLocationSet = true;}
		}
		
		public String RequestMethod
		{
			 get { return m_RequestMethod;  }
			 set { m_RequestMethod = value; RequestMethodSet = true;}
		}
		
		public String RequestBody
		{
			 get { return m_RequestBody;  }
			 set { m_RequestBody = value; RequestBodySet = true;}
		}
		
		public Int32? MaxRunTime
		{
			 get { return m_MaxRunTime;  }
			 set { m_MaxRunTime = value; MaxRunTimeSet = true;}
		}


        /// <summary>
        /// Used as the element name when this DTO sits in a DTOCollection.
        /// </summary>
        public override string ClassKeyName
        {
            get {return "WebRequestTask";}
        }

        [IgnoreDataMember()]
        [XmlIgnore()]
        public override ClassID CID
        {
            get {return ClassID.WebRequestTask;}
        }

        #region Relationship properties

        /// <summary>
        /// Relationship: Web Credential Profile
        /// 
        /// Backing variable for the 'CredentialProfile' child DTO object member.
        /// </summary>
        private CredentialProfileDTO m_CredentialProfile;
        public bool CredentialProfileSet = false;
        
        /// <summary>
        /// Relationship: Web Credential Profile
        ///
        /// Exposes access to the 'CredentialProfile' child DTO object member.
        /// </summary>
        public CredentialProfileDTO CredentialProfile
        {
            get {return m_CredentialProfile;}
            set
            {
                m_CredentialProfile = value;
                CredentialProfileSet = true;
            }
        }
		#endregion Relationship properties


        #region XML serialization methods

        /// <summary>
        /// XML reader - processes extended attributes
        /// </summary>
        /// <param name="reader">The XmlReader used to read the attribute</param>
        /// <returns>Boolean value indicating whether the attribute was successfully processed</returns>
        protected override Boolean TryReadXml(DTOSerializationContext context, XmlReader reader)
        {
            // Names the base class recognizes are consumed there before the switch is reached.
            if (base.TryReadXml(context, reader))
            {
                return true;
            }
            
            switch (reader.LocalName)
            {
				case "RequestURL":
					m_RequestURL = XmlUtil.ReadValue(reader, this.RequestURL);
					RequestURLSet = true;
					return true;
				case "SaveAsCapturedFile":
					m_SaveAsCapturedFile = XmlUtil.ReadValue(reader, this.SaveAsCapturedFile);
					SaveAsCapturedFileSet = true;
					return true;
				case "SaveToLocation":
					m_SaveToLocation = XmlUtil.ReadValue(reader, this.SaveToLocation);
					SaveToLocationSet = true;
					return true;
				case "RequestMethod":
					m_RequestMethod = XmlUtil.ReadValue(reader, this.RequestMethod);
					RequestMethodSet = true;
					return true;
				case "RequestBody":
					m_RequestBody = XmlUtil.ReadValue(reader, this.RequestBody);
					RequestBodySet = true;
					return true;
				case "MaxRunTime":
					// The nullable Int32? overload is chosen here because both the field and the
					// current property value are Int32?.
					m_MaxRunTime = XmlUtil.ReadValue(reader, this.MaxRunTime);
					MaxRunTimeSet = true;
					return true;

            	case "CredentialProfile":
            	    // Field and flag are both filled by ReadRelatedDTO through out parameters.
            	    ReadRelatedDTO<CredentialProfileDTO>(context, reader, "CredentialProfile", out m_CredentialProfile, out CredentialProfileSet);
	                return true;

                default :
                    return CustomReadXml(context, reader);
            }
        }

        public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
        {
            // A repeat of an object already written in this context becomes only a "ref" attribute
            // with its UniqueID, with no member elements.
            if (context.WrittenObjects.Contains(this))
            {
                writer.WriteAttributeString("ref", this.UniqueID.ToString());
                return;
            }

            // Base content first; a reference instance stops after it and writes none of the
            // members below.
            base.WriteXml(context, writer);
            if (IsReference) { return; }
            if (RequestURLSet)
            {
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "RequestURL", this.RequestURL);
            }
            if (SaveAsCapturedFileSet)
            {
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "SaveAsCapturedFile", this.SaveAsCapturedFile);
            }
            if (SaveToLocationSet)
            {
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "SaveToLocation", this.SaveToLocation);
            }
            if (RequestMethodSet)
            {
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "RequestMethod", this.RequestMethod);
            }
            if (RequestBodySet)
            {
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "RequestBody", this.RequestBody);
            }
            if (MaxRunTimeSet)
            {
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "MaxRunTime", this.MaxRunTime);
            }
            // The credential profile is written after all scalar members and before
            // CustomWriteXml.
            if (this.CredentialProfileSet)
            {
                WriteRelatedDTO(context, writer, "CredentialProfile", CredentialProfile);
            }
            
            CustomWriteXml(context, writer);
        }



        #endregion
    }

	
	/// <summary>
	/// Derives from TriggerDTO rather than TaskDTO and carries eight scalar settings plus one
	/// related CredentialProfileDTO named Credentials.
	/// </summary>
	[Serializable()]
	public class WMITriggerDTO : TriggerDTO
    {
        /// <summary>
        /// Stored as plain ints with no range check here; any int value assigned or read is kept
        /// and written as is.
        /// </summary>
        private int m_AuthenticationLevel;
        public bool AuthenticationLevelSet = false;

        private int m_ImpersonationLevel;
        public bool ImpersonationLevelSet = false;

        /// <summary>
        /// No unit conversion happens in this class; the number is written exactly as stored.
        /// </summary>
        private int m_PollingInterval;
        public bool PollingIntervalSet = false;

        private string m_Authority;
        public bool AuthoritySet = false;

        private string m_Locale;
        public bool LocaleSet = false;

        private string m_Namespace;
        public bool NamespaceSet = false;

        private string m_Query;
        public bool QuerySet = false;

        private string m_QueryLanguage;
        public bool QueryLanguageSet = false;

        public WMITriggerDTO()
            : base()
        {
        }


		public int AuthenticationLevel
		{
			 get { return m_AuthenticationLevel;  }
			 set { m_AuthenticationLevel = value; AuthenticationLevelSet = true;}
		}
		
		public int ImpersonationLevel
		{
			 get { return m_ImpersonationLevel;  }
			 set { m_ImpersonationLevel = value; ImpersonationLevelSet = true;}
		}
		
		public int PollingInterval
		{
			 get { return m_PollingInterval;  }
			 set { m_PollingInterval = value; PollingIntervalSet = true;}
		}
		
		public string Authority
		{
			 get { return m_Authority;  }
			 set { m_Authority = value; AuthoritySet = true;}
		}
		
		public string Locale
		{
			 get { return m_Locale;  }
			 set { m_Locale = value; LocaleSet = true;}
		}
		
		public string Namespace
		{
			 get { return m_Namespace;  }
			 set { m_Namespace = value; NamespaceSet = true;}
		}
		
		public string Query
		{
			 get { return m_Query;  }
			 set { m_Query = value; QuerySet = true;}
		}
		
		public string QueryLanguage
		{
			 get { return m_QueryLanguage;  }
			 set { m_QueryLanguage = value; QueryLanguageSet = true;}
		}


        /// <summary>
        /// Used as the element name when this DTO sits in a DTOCollection.
        /// </summary>
        public override string ClassKeyName
        {
            get {return "WMITrigger";}
        }

        [IgnoreDataMember()]
        [XmlIgnore()]
        public override ClassID CID
        {
            get {return ClassID.WMITrigger;}
        }

        #region Relationship properties

        /// <summary>
        /// Relationship: WMI Credential Profile
        /// 
        /// Backing variable for the 'Credentials' child DTO object member.
        /// </summary>
        private CredentialProfileDTO m_Credentials;
        public bool CredentialsSet = false;
        
        /// <summary>
        /// Relationship: WMI Credential Profile
        ///
        /// Exposes access to the 'Credentials' child DTO object member.
        /// </summary>
        public CredentialProfileDTO Credentials
        {
            get {return m_Credentials;}
            set
            {
                m_Credentials = value;
                CredentialsSet = true;
            }
        }
		#endregion Relationship properties


        #region XML serialization methods

        /// <summary>
        /// XML reader - processes extended attributes
        /// </summary>
        /// <param name="reader">The XmlReader used to read the attribute</param>
        /// <returns>Boolean value indicating whether the attribute was successfully processed</returns>
        protected override Boolean TryReadXml(DTOSerializationContext context, XmlReader reader)
        {
            // Names the base class recognizes are consumed there before the switch is reached.
            if (base.TryReadXml(context, reader))
            {
                return true;
            }
            
            switch (reader.LocalName)
            {
				case "AuthenticationLevel":
					m_AuthenticationLevel = XmlUtil.ReadValue(reader, this.AuthenticationLevel);
					AuthenticationLevelSet = true;
					return true;
				case "ImpersonationLevel":
					m_ImpersonationLevel = XmlUtil.ReadValue(reader, this.ImpersonationLevel);
					ImpersonationLevelSet = true;
					return true;
				case "PollingInterval":
					m_PollingInterval = XmlUtil.ReadValue(reader, this.PollingInterval);
					PollingIntervalSet = true;
					return true;
				case "Authority":
					m_Authority = XmlUtil.ReadValue(reader, this.Authority);
					AuthoritySet = true;
					return true;
				case "Locale":
					m_Locale = XmlUtil.ReadValue(reader, this.Locale);
					LocaleSet = true;
					return true;
				case "Namespace":
					m_Namespace = XmlUtil.ReadValue(reader, this.Namespace);
					NamespaceSet = true;
					return true;
				case "Query":
					m_Query = XmlUtil.ReadValue(reader, this.Query);
					QuerySet = true;
					return true;
				case "QueryLanguage":
					m_QueryLanguage = XmlUtil.ReadValue(reader, this.QueryLanguage);
					QueryLanguageSet = true;
					return true;

            	// Field and flag are both filled by ReadRelatedDTO through out parameters.
            	case "Credentials":
            	    ReadRelatedDTO<CredentialProfileDTO>(context, reader, "Credentials", out m_Credentials, out CredentialsSet);
	                return true;

                default :
                    return CustomReadXml(context, reader);
            }
        }

        public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
        {
            // A repeat of an object already written in this context becomes only a "ref" attribute
            // with its UniqueID.
            if (context.WrittenObjects.Contains(this))
            {
                writer.WriteAttributeString("ref", this.UniqueID.ToString());
                return;
            }

            base.WriteXml(context, writer);
            // A reference instance stops after the base content and writes none of the settings
            // below.
            if (IsReference) { return; }
            if (AuthenticationLevelSet)
            {
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "AuthenticationLevel", this.AuthenticationLevel);
            }
            if (ImpersonationLevelSet)
            {
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ImpersonationLevel", this.ImpersonationLevel);
            }
            if (PollingIntervalSet)
            {
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "PollingInterval", this.PollingInterval);
            }
            if (AuthoritySet)
            {
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "Authority", this.Authority);
            }
            if (LocaleSet)
            {
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "Locale", this.Locale);
            }
            if (NamespaceSet)
            {
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "Namespace", this.Namespace);
            }
            if (QuerySet)
            {
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "Query", this.Query);
            }
            if (QueryLanguageSet)
            {
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "QueryLanguage", this.QueryLanguage);
            }
            // Credentials are written after all eight scalar members, then CustomWriteXml runs
            // last.
            if (this.CredentialsSet)
            {
                WriteRelatedDTO(context, writer, "Credentials", Credentials);
            }
            
            CustomWriteXml(context, writer);
        }



        #endregion
    }
	
	/// <summary>
	/// A List&lt;T&gt; of DTOs that implements IXmlSerializable and IDTOList; the constraint on T
	/// guarantees every non-null item is a DTOBase.
	/// </summary>
	[Serializable()]
	public class DTOCollection<T> : List<T>, IXmlSerializable, IDTOList where T : DTOBase
	{
	    public DTOCollection() : base() {}

        /// <summary>
        /// Copies references from the source list through AddFrom(List&lt;T&gt;), skipping null
        /// entries; the items themselves are shared, and a null source throws when Count is read.
        /// </summary>
        public DTOCollection(List<T> source) : base()
        {
            this.AddFrom(source);
        }

        #region IXmlSerializable Members

        /// <summary>
        /// Returns null, as IXmlSerializable implementations commonly do when no schema is
        /// supplied.
        /// </summary>
        public XmlSchema GetSchema()
        {
            return null;
        }

        /// <summary>
        /// Each call through IXmlSerializable creates a fresh context, so tracking of written
        /// objects does not carry over between separate calls.
        /// </summary>
        public virtual void WriteXml(XmlWriter writer)
        {
            this.WriteXml(new DTOSerializationContext(), writer);
        }

        public virtual void ReadXml(XmlReader reader)
        {
            this.ReadXml(new DTOSerializationContext(), reader);
        }

        public void WriteXml(DTOSerializationContext context, XmlWriter writer)
        {
            // Items are written in list order, which is the order they are added back on read.
            for (int i = 0; i < this.Count; ++i)
            {
                // Null entries are skipped: a list [a, null, b] writes two elements and reads back
                // as a list of two.
                DTOBase item = this[i] as DTOBase;

                if (item != null)
                {
                    // Each item is wrapped in an element named by its ClassKeyName, so a
                    // VariableUpdateTaskDTO is written inside a "VariableUpdateTask" element, with
                    // its own content written between start and end.
                    writer.WriteStartElement(item.ClassKeyName);
                    
                    item.WriteXml(context, writer);
                    
                    writer.WriteEndElement();
                }
            }
        }

        public void ReadXml(DTOSerializationContext context, XmlReader reader)
        {
            // IsEmptyElement must be captured before Read moves the reader off the collection
            // element; an empty element is consumed and the list is left unchanged.
            var emptyDTO = reader.IsEmptyElement;
            
            reader.Read();
            
            if (emptyDTO)
            {
                return;
            }
            
            // Each start element is handed to ReadRelatedDTO; IsStartElement first skips
            // whitespace and comments, so any other node, normally the wrapper's end tag, ends the
            // loop.
            while (!reader.EOF)
            {
                if (reader.IsStartElement())
                {
                    // Results that are null or not of type T are dropped without error, so the
                    // list can come back shorter than the number of child elements.
                    T item = DTOBase.ReadRelatedDTO(context, reader) as T;

                    if (item != null)
                    {
                        this.Add(item);
                    }
                }
                else
                {
                    // Consumes the closing node so the caller continues after the collection
                    // element.
                    reader.Read();
                    break;
                }
            }
        }

        /// <summary>
        /// Gives IDTOList access by position; an index outside 0 to Count-1 throws from the List
        /// indexer.
        /// </summary>
        public DTOBase ItemAt(int index)
        {
            return this[index] as DTOBase;
        }
        
        #endregion

	    /// <summary>
	    /// Returns the first item, or null for an empty list; items after the first are ignored.
	    /// </summary>
	    public DTOBase ReturnSingleItem()
	    {
	        if (this.Count == 0) { return null; }
	        
	        return this[0] as DTOBase;
	    }
	    
	    /// <summary>
	    /// Assigns sequence numbers 0 to Count-1 in list order, passing an empty string as the
	    /// first argument; with items [s, s, x, s] where x is not an ISequencedCollectionMember,
	    /// only the first two get 0 and 1 and the loop stops at x.
	    /// </summary>
	    public virtual void RenumberContents()
	    {
	        for (Int32 i = 0; i < this.Count; i++)
	        {
                var t = this[i] as ISequencedCollectionMember;
		        
                if (t == null) { break; }
		        
                t.SetSequenceNumber("", i);
	        }
	    }
	    
	    /// <summary>
        /// Merges the items in the source into this collection.
        /// </summary>
        /// <param name="source">Collection of objects to merge into this object.</param>
        public void AddFrom(DTOCollection<T> source)
        {
            // Appends every item, nulls included, with no duplicate check, so merging the same
            // source twice doubles its entries.
            for (int idx = 0; idx < source.Count; idx++)
            {
                this.Add(source[idx]);
            }
        }

        /// <summary>
        /// Merges the items in the source into this collection.
        /// </summary>
        /// <param name="source">Collection of objects to merge into this object.</param>
        public void AddFrom(List<DTOBase> source)
        {
            for (var idx = 0; idx < source.Count; idx++)
            {
                // Keeps only items that are non-null and of type T, silently skipping all others.
                T item = source[idx] as T;

                if (item != null)
                {
                    this.Add(item);
                }
            }
        }

        /// <summary>
        /// Merges the items in the source into this collection.
        /// </summary>
        /// <param name="source">Collection of objects to merge into this object.</param>
        public void AddFrom(List<T> source)
        {
            for (Int32 idx = 0; idx < source.Count; idx++)
            {
                // The cast cannot fail for a List<T>, so its only effect is to skip null entries.
                T item = source[idx] as T;
                
                if (item != null)
                {
                    this.Add(item);
                }
            }
        }
	}
}
