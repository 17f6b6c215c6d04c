/*
 * Holds a script's settings as a data-transfer object that can be read from and written to XML.
 * Every value property pairs a private backing field with a public Set flag that its setter
 * raises. WriteXml emits only the elements whose flag is up, so a value that was never assigned is
 * left out rather than written as its default. TryReadXml handles the element the reader is on: it
 * offers the element to the base class first, then matches the element's local name and raises the
 * same flag, so reading and then writing reproduces the same set of elements. Related libraries
 * and included scripts travel as nested collections through the base class helpers.
 */
using System;
using System.Text;
using System.Xml;

using System.Security.Cryptography;
using System.Xml.Serialization;


using RenroTia.adTempus.Shared;




namespace RenroTia.adTempus.EntityCore
{
	public class ScriptDTO : ADTObjectDTO, IXmlSerializable
	{
		#region Memebers

		/// <summary>
		/// Each backing field below is paired with a public Set flag. The flag, not the value,
		/// decides whether WriteXml emits the element, so assigning false here still causes a
		/// Shared element to be written.
		/// </summary>
		private bool m_Shared;
		public bool SharedSet;

		private string m_Name;
		public bool NameSet;

		private string m_ScriptBody;
		public bool ScriptBodySet;

		/// <summary>
		/// Nullable, so a true ScriptOptionsSet with a null value means "assigned null", which is
		/// different from never assigned.
		/// </summary>
		private ScriptOptions? m_ScriptOptions;
		public bool ScriptOptionsSet;

		private string m_ScriptLanguage;
		public bool ScriptLanguageSet;

		private int? m_MaxRunTime;
		public bool MaxRunTimeSet;

		private string m_References;
		public bool ReferencesSet;

		private bool m_RunIsolated;
		public bool RunIsolatedSet;

		private bool m_CaptureOutput;
		public bool CaptureOutputSet;

		/// <summary>
		/// Stays null until the IncludeLibraries getter creates it on demand, the setter assigns
		/// it, or TryReadXml fills it.
		/// </summary>
		private DTOCollection<ScriptLibraryDTO> m_IncludeLibraries;
		public bool IncludeLibrariesSet;

		private DTOCollection<ScriptDTO> m_IncludeScripts;
		public bool IncludeScriptsSet;

		public bool Shared
		{
			get
			{
				return m_Shared;
			}
			set
			{
				m_Shared = value;
				SharedSet = true;
			}
		}

		public string Name
		{
			get
			{
				return m_Name;
			}
			set
			{
				m_Name = value;
				NameSet = true;
			}
		}

		public string ScriptBody
		{
			get
			{
				return m_ScriptBody;
			}
			set
			{
				m_ScriptBody = value;
				ScriptBodySet = true;
			}
		}

		public ScriptOptions? ScriptOptions
		{
			get
			{
				return m_ScriptOptions;
			}
			set
			{
				m_ScriptOptions = value;
				ScriptOptionsSet = true;
			}
		}

		public string ScriptLanguage
		{
			get
			{
				return m_ScriptLanguage;
			}
			set
			{
				m_ScriptLanguage = value;
				ScriptLanguageSet = true;
			}
		}

		public int? MaxRunTime
		{
			get
			{
				return m_MaxRunTime;
			}
			set
			{
				m_MaxRunTime = value;
				MaxRunTimeSet = true;
			}
		}

		public string References
		{
			get
			{
				return m_References;
			}
			set
			{
				m_References = value;
				ReferencesSet = true;
			}
		}

		public bool RunIsolated
		{
			get
			{
				return m_RunIsolated;
			}
			set
			{
				m_RunIsolated = value;
				RunIsolatedSet = true;
			}
		}

		public bool CaptureOutput
		{
			get
			{
				return m_CaptureOutput;
			}
			set
			{
				m_CaptureOutput = value;
				CaptureOutputSet = true;
			}
		}


		#endregion

		#region Constructors

		public ScriptDTO() : base () {}

		#endregion

		#region DTO Identity

		public override string ClassKeyName
		{
			get
			{
				return "Script";
			}
		}

		/// <summary>
		/// Fixed per type, and the two attributes keep it out of data-contract and XmlSerializer
		/// member output.
		/// </summary>
		[System.Runtime.Serialization.IgnoreDataMember]
		[System.Xml.Serialization.XmlIgnore]
		public override ClassID CID
		{
			get
			{
				return ClassID.Script;
			}
		}

		#endregion

		#region Relationship Properties

		/// <summary>
		/// Reading this property while the field is null creates an empty collection and raises
		/// IncludeLibrariesSet. Even a read-only access therefore makes WriteXml emit an
		/// IncludeLibraries element afterwards, so check IncludeLibrariesSet first if that must not
		/// happen.
		/// </summary>
		public DTOCollection<ScriptLibraryDTO> IncludeLibraries
		{
			get
			{
				if (m_IncludeLibraries == null)
				{
					m_IncludeLibraries = new DTOCollection<ScriptLibraryDTO>();
					IncludeLibrariesSet = true;
				}

				return m_IncludeLibraries;
			}
			set
			{
				m_IncludeLibraries = value;
				IncludeLibrariesSet = true;
			}
		}

		/// <summary>
		/// Same on-demand creation as IncludeLibraries: the first get on a null field marks the
		/// collection as set.
		/// </summary>
		public DTOCollection<ScriptDTO> IncludeScripts
		{
			get
			{
				if (m_IncludeScripts == null)
				{
					m_IncludeScripts = new DTOCollection<ScriptDTO>();
					IncludeScriptsSet = true;
				}

				return m_IncludeScripts;
			}
			set
			{
				m_IncludeScripts = value;
				IncludeScriptsSet = true;
			}
		}



		#endregion

		#region Serialization

		/// <summary>
		/// Returns true when the current element was consumed. The base class gets the first
		/// chance, so its element names are handled before the names below. Any unknown name falls
		/// through to CustomReadXml, whose result becomes the return value.
		/// </summary>
		protected override bool TryReadXml(DTOSerializationContext context, System.Xml.XmlReader reader)
		{
			if (base.TryReadXml(context, reader))
			{
				return true;
			}

			switch (reader.LocalName)
			{
				case "Shared":
					// Assigns the field directly and raises the flag by hand, doing the same thing
					// the setter would do.
					m_Shared = XmlUtil.ReadValue(reader, Shared);
					SharedSet = true;
					return true;
				case "Name":
					m_Name = XmlUtil.ReadValue(reader, Name);
					NameSet = true;
					return true;
				case "ScriptBody":
					m_ScriptBody = XmlUtil.ReadValue(reader, ScriptBody);
					ScriptBodySet = true;
					return true;
				case "ScriptOptions":
					// ScriptOptions passes an explicit type argument, unlike the string, bool and
					// int? cases around it.
					m_ScriptOptions = XmlUtil.ReadValue<ScriptOptions>(reader, ScriptOptions);
					ScriptOptionsSet = true;
					return true;
				case "ScriptLanguage":
					m_ScriptLanguage = XmlUtil.ReadValue(reader, ScriptLanguage);
					ScriptLanguageSet = true;
					return true;
				case "MaxRunTime":
					m_MaxRunTime = XmlUtil.ReadValue(reader, MaxRunTime);
					MaxRunTimeSet = true;
					return true;
				case "References":
					m_References = XmlUtil.ReadValue(reader, References);
					ReferencesSet = true;
					return true;
				case "RunIsolated":
					m_RunIsolated = XmlUtil.ReadValue(reader, RunIsolated);
					RunIsolatedSet = true;
					return true;
				case "CaptureOutput":
					m_CaptureOutput = XmlUtil.ReadValue(reader, CaptureOutput);
					CaptureOutputSet = true;
					return true;
				case "IncludeLibraries":
					// The collection and its flag are both out parameters, so the helper sets
					// m_IncludeLibraries and IncludeLibrariesSet itself instead of this case
					// raising the flag.
					ReadRelatedCollection<ScriptLibraryDTO>(context, reader, "IncludeLibraries", out m_IncludeLibraries, out IncludeLibrariesSet);
					return true;
				case "IncludeScripts":
					ReadRelatedCollection<ScriptDTO>(context, reader, "IncludeScripts", out m_IncludeScripts, out IncludeScriptsSet);
					return true;
				
			}
			return CustomReadXml(context, reader);
		}

		/// <summary>
		/// Once this object is in context.WrittenObjects, any later encounter, such as the same
		/// script reached again through IncludeScripts, writes only a ref attribute holding its
		/// UniqueID and nothing else.
		/// </summary>
		public override void WriteXml(DTOSerializationContext context, System.Xml.XmlWriter writer)
		{
			if (context.WrittenObjects.Contains(this))
			{
				writer.WriteAttributeString("ref", UniqueID.ToString());
				return;
			}

			base.WriteXml(context, writer);

			// When IsReference is true, only what the base class wrote is kept; none of the
			// properties below are emitted and CustomWriteXml is not called.
			if (IsReference)
			{
				return;
			}

			// Elements are written in this fixed order, while TryReadXml matches each one by name
			// rather than by position.
			if (SharedSet)
			{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "Shared", Shared);
			}
			if (NameSet)
			{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "Name", Name);
			}
			if (ScriptBodySet)
			{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ScriptBody", ScriptBody);
			}
			if (ScriptOptionsSet)
			{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ScriptOptions", ScriptOptions);
			}
			if (ScriptLanguageSet)
			{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ScriptLanguage", ScriptLanguage);
			}
			if (MaxRunTimeSet)
			{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "MaxRunTime", MaxRunTime);
			}
			if (ReferencesSet)
			{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "References", References);
			}
			if (RunIsolatedSet)
			{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "RunIsolated", RunIsolated);
			}
			if (CaptureOutputSet)
			{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "CaptureOutput", CaptureOutput);
			}
			if (IncludeLibrariesSet)
			{
				// If IncludeLibraries was assigned null, its flag is true but the field is null,
				// so this getter call replaces it with an empty collection and null is written as
				// an empty collection.
				WriteRelatedCollection<ScriptLibraryDTO>(context, writer, "IncludeLibraries", IncludeLibraries);
			}
			if (IncludeScriptsSet)
			{
				WriteRelatedCollection<ScriptDTO>(context, writer, "IncludeScripts", IncludeScripts);
			}
			// Runs last, so any extra elements it adds follow the generated ones.
			CustomWriteXml(context, writer);
		}

		#endregion

		#region Helper Methods

		/// <summary>
		/// Example: Name "Nightly" gives "Nightly (" followed by the OID text and ")". A null or
		/// empty Name gives the OID text alone.
		/// </summary>
		public string GetDebugDescription()
		{
			// Try to create a meaningful description for debugging
			if(string.IsNullOrEmpty(Name))
			{
				return OID.ToString();
			}

			StringBuilder text = new StringBuilder();
			text.Append(Name);
			text.Append(" (");
			text.Append(OID.ToString());
			text.Append(")");
			return text.ToString();

		}



		#endregion

	}
}
