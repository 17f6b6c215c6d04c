/*
 * Represents a reusable script library as an XML-serializable DTO with a name, body, language and
 * references, plus a collection of other libraries it includes. Each setter raises a public Set
 * flag, WriteXml writes only the flagged values after the base class's output, and TryReadXml
 * raises the same flags for the element names it recognizes. IncludeLibraries holds this same
 * type, so libraries can nest. The WrittenObjects check in WriteXml turns a repeat encounter into
 * a ref attribute.
 */
using System;
using System.Text;
using System.Xml;

using System.Security.Cryptography;
using System.Xml.Serialization;


using RenroTia.adTempus.Shared;




namespace RenroTia.adTempus.EntityCore
{
	public class ScriptLibraryDTO : ADTObjectDTO, IXmlSerializable
	{
		#region Memebers

		private string m_Name;
		public bool NameSet;

		private string m_ScriptBody;
		public bool ScriptBodySet;

		private string m_ScriptLanguage;
		public bool ScriptLanguageSet;

		private string m_References;
		public bool ReferencesSet;

		/// <summary>
		/// Null until first needed. Any get on a null field creates an empty collection and marks
		/// it as set, so it will then be written.
		/// </summary>
		private DTOCollection<ScriptLibraryDTO> m_IncludeLibraries;
		public bool IncludeLibrariesSet;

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


		#endregion

		#region Constructors

		public ScriptLibraryDTO() : base () {}

		#endregion

		#region DTO Identity

		public override string ClassKeyName
		{
			get
			{
				return "ScriptLibrary";
			}
		}

		[System.Runtime.Serialization.IgnoreDataMember]
		[System.Xml.Serialization.XmlIgnore]
		public override ClassID CID
		{
			get
			{
				return ClassID.ScriptLibrary;
			}
		}

		#endregion

		#region Relationship Properties

		/// <summary>
		/// Setting null raises the flag while leaving the field null. The next get, including the
		/// one inside WriteXml, then replaces it with an empty collection.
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



		#endregion

		#region Serialization

		/// <summary>
		/// The base class is tried first, then the five names below; any other name goes to
		/// CustomReadXml.
		/// </summary>
		protected override bool TryReadXml(DTOSerializationContext context, System.Xml.XmlReader reader)
		{
			if (base.TryReadXml(context, reader))
			{
				return true;
			}

			switch (reader.LocalName)
			{
				case "Name":
					m_Name = XmlUtil.ReadValue(reader, Name);
					NameSet = true;
					return true;
				case "ScriptBody":
					m_ScriptBody = XmlUtil.ReadValue(reader, ScriptBody);
					ScriptBodySet = true;
					return true;
				case "ScriptLanguage":
					m_ScriptLanguage = XmlUtil.ReadValue(reader, ScriptLanguage);
					ScriptLanguageSet = true;
					return true;
				case "References":
					m_References = XmlUtil.ReadValue(reader, References);
					ReferencesSet = true;
					return true;
				case "IncludeLibraries":
					// Both the collection and its flag are returned through out parameters, so no
					// flag is raised by hand here.
					ReadRelatedCollection<ScriptLibraryDTO>(context, reader, "IncludeLibraries", out m_IncludeLibraries, out IncludeLibrariesSet);
					return true;
				
			}
			return CustomReadXml(context, reader);
		}

		public override void WriteXml(DTOSerializationContext context, System.Xml.XmlWriter writer)
		{
			// A library already in context.WrittenObjects, for example one included by several
			// others, is written as just a ref attribute with its UniqueID.
			if (context.WrittenObjects.Contains(this))
			{
				writer.WriteAttributeString("ref", UniqueID.ToString());
				return;
			}

			base.WriteXml(context, writer);

			if (IsReference)
			{
				return;
			}

			if (NameSet)
			{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "Name", Name);
			}
			if (ScriptBodySet)
			{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ScriptBody", ScriptBody);
			}
			if (ScriptLanguageSet)
			{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ScriptLanguage", ScriptLanguage);
			}
			if (ReferencesSet)
			{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "References", References);
			}
			if (IncludeLibrariesSet)
			{
				WriteRelatedCollection<ScriptLibraryDTO>(context, writer, "IncludeLibraries", IncludeLibraries);
			}
			CustomWriteXml(context, writer);
		}

		#endregion

		#region Helper Methods

		/// <summary>
		/// Example: Name "Utilities" gives "Utilities (" followed by the OID text and ")". A null
		/// or empty Name gives the OID text alone.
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


		/// <summary>
		/// Computed from OID on every get rather than stored, so it has no Set flag, and the
		/// attributes keep it out of serialized output. It is true only when OID equals the
		/// ObjectID of WellKnownOIDs.DefaultFunctionLibrary.
		/// </summary>
		[System.Runtime.Serialization.IgnoreDataMember]
		[System.Xml.Serialization.XmlIgnore]
		public bool IsDefaultFunctionLibrary
		{
			get
			{
				return WellKnownOIDs.DefaultFunctionLibrary.ObjectID.Equals(OID);
			}
		}

		#endregion

	}
}
