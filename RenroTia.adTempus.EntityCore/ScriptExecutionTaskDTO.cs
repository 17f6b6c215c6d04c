/*
 * Carries a script-execution task's settings on top of the TaskDTO base and moves them to and from
 * XML. Each value property has a backing field and a public Set flag that its setter raises.
 * WriteXml writes the base class's output first and then only the flagged values. TryReadXml lets
 * the base class claim an element before matching its own names and raising the same flags. The
 * script to run is held as a single related ScriptDTO, next to a script file name and language
 * that this class stores separately from it.
 */
using System;
using System.Xml;

using System.Security.Cryptography;
using System.Xml.Serialization;


using RenroTia.adTempus.Shared;




namespace RenroTia.adTempus.EntityCore
{
	public class ScriptExecutionTaskDTO : TaskDTO, IXmlSerializable
	{
		#region Memebers

		private string m_ScriptFile;
		public bool ScriptFileSet;

		private string m_ScriptFileLanguage;
		public bool ScriptFileLanguageSet;

		/// <summary>
		/// Not nullable, unlike ExitCodeCriterion: an unset value still reads as the enum default,
		/// so SuccessCriterionSet is the only way to tell that it was never given.
		/// </summary>
		private SuccessCriterion m_SuccessCriterion;
		public bool SuccessCriterionSet;

		private int? m_MaxRunTime;
		public bool MaxRunTimeSet;

		private bool m_AllowUserInterface;
		public bool AllowUserInterfaceSet;

		/// <summary>
		/// Nullable, so an assigned null can be told apart from a never-assigned value through
		/// ExitCodeCriterionSet.
		/// </summary>
		private ExitCodeTestType? m_ExitCodeCriterion;
		public bool ExitCodeCriterionSet;

		/// <summary>
		/// SuccessMaxCode, SuccessMinCode and SuccessRange are each stored exactly as given; this
		/// class enforces no relation among them.
		/// </summary>
		private int? m_SuccessMaxCode;
		public bool SuccessMaxCodeSet;

		private int? m_SuccessMinCode;
		public bool SuccessMinCodeSet;

		private bool m_RunIsolated;
		public bool RunIsolatedSet;

		private string m_CommandLineParameters;
		public bool CommandLineParametersSet;

		private bool m_CaptureOutput;
		public bool CaptureOutputSet;

		private string m_SuccessRange;
		public bool SuccessRangeSet;

		/// <summary>
		/// A single related object, not a collection. Unlike ScriptDTO's IncludeScripts it is never
		/// created on demand, so Script stays null until it is assigned or read.
		/// </summary>
		private ScriptDTO m_Script;
		public bool ScriptSet;

		public string ScriptFile
		{
			get
			{
				return m_ScriptFile;
			}
			set
			{
				m_ScriptFile = value;
				ScriptFileSet = true;
			}
		}

		public string ScriptFileLanguage
		{
			get
			{
				return m_ScriptFileLanguage;
			}
			set
			{
				m_ScriptFileLanguage = value;
				ScriptFileLanguageSet = true;
			}
		}

		public SuccessCriterion SuccessCriterion
		{
			get
			{
				return m_SuccessCriterion;
			}
			set
			{
				m_SuccessCriterion = value;
				SuccessCriterionSet = true;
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

		public bool AllowUserInterface
		{
			get
			{
				return m_AllowUserInterface;
			}
			set
			{
				m_AllowUserInterface = value;
				AllowUserInterfaceSet = true;
			}
		}

		public ExitCodeTestType? ExitCodeCriterion
		{
			get
			{
				return m_ExitCodeCriterion;
			}
			set
			{
				m_ExitCodeCriterion = value;
				ExitCodeCriterionSet = true;
			}
		}

		public int? SuccessMaxCode
		{
			get
			{
				return m_SuccessMaxCode;
			}
			set
			{
				m_SuccessMaxCode = value;
				SuccessMaxCodeSet = true;
			}
		}

		public int? SuccessMinCode
		{
			get
			{
				return m_SuccessMinCode;
			}
			set
			{
				m_SuccessMinCode = value;
				SuccessMinCodeSet = true;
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

		public string CommandLineParameters
		{
			get
			{
				return m_CommandLineParameters;
			}
			set
			{
				m_CommandLineParameters = value;
				CommandLineParametersSet = true;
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

		public string SuccessRange
		{
			get
			{
				return m_SuccessRange;
			}
			set
			{
				m_SuccessRange = value;
				SuccessRangeSet = true;
			}
		}


		#endregion

		#region Constructors

		public ScriptExecutionTaskDTO() : base () {}

		#endregion

		#region DTO Identity

		public override string ClassKeyName
		{
			get
			{
				return "ScriptExecutionTask";
			}
		}

		/// <summary>
		/// Constant for this type, and the two attributes keep it out of data-contract and
		/// XmlSerializer member output. The WriteXml below does not write it either.
		/// </summary>
		[System.Runtime.Serialization.IgnoreDataMember]
		[System.Xml.Serialization.XmlIgnore]
		public override ClassID CID
		{
			get
			{
				return ClassID.ScriptExecutionTask;
			}
		}

		#endregion

		#region Relationship Properties


		/// <summary>
		/// Assigning null still raises ScriptSet, and WriteXml then passes the null Script on to
		/// WriteRelatedDTO.
		/// </summary>
		public ScriptDTO Script
		{
			get
			{
				return m_Script;
			}
			set
			{
				m_Script = value;
				ScriptSet = true;
			}
		}



		#endregion

		#region Serialization

		/// <summary>
		/// Returns true when this DTO consumed the current element. TaskDTO's names are tried
		/// first, then the names below, and anything else goes to CustomReadXml.
		/// </summary>
		protected override bool TryReadXml(DTOSerializationContext context, System.Xml.XmlReader reader)
		{
			if (base.TryReadXml(context, reader))
			{
				return true;
			}

			switch (reader.LocalName)
			{
				case "ScriptFile":
					m_ScriptFile = XmlUtil.ReadValue(reader, ScriptFile);
					ScriptFileSet = true;
					return true;
				case "ScriptFileLanguage":
					m_ScriptFileLanguage = XmlUtil.ReadValue(reader, ScriptFileLanguage);
					ScriptFileLanguageSet = true;
					return true;
				case "SuccessCriterion":
					// The enum-typed values, SuccessCriterion and ExitCodeCriterion, pass an
					// explicit type argument. The string, bool and int? cases infer theirs from
					// the current property value.
					m_SuccessCriterion = XmlUtil.ReadValue<SuccessCriterion>(reader, SuccessCriterion);
					SuccessCriterionSet = true;
					return true;
				case "MaxRunTime":
					m_MaxRunTime = XmlUtil.ReadValue(reader, MaxRunTime);
					MaxRunTimeSet = true;
					return true;
				case "AllowUserInterface":
					m_AllowUserInterface = XmlUtil.ReadValue(reader, AllowUserInterface);
					AllowUserInterfaceSet = true;
					return true;
				case "ExitCodeCriterion":
					m_ExitCodeCriterion = XmlUtil.ReadValue<ExitCodeTestType>(reader, ExitCodeCriterion);
					ExitCodeCriterionSet = true;
					return true;
				case "SuccessMaxCode":
					m_SuccessMaxCode = XmlUtil.ReadValue(reader, SuccessMaxCode);
					SuccessMaxCodeSet = true;
					return true;
				case "SuccessMinCode":
					m_SuccessMinCode = XmlUtil.ReadValue(reader, SuccessMinCode);
					SuccessMinCodeSet = true;
					return true;
				case "RunIsolated":
					m_RunIsolated = XmlUtil.ReadValue(reader, RunIsolated);
					RunIsolatedSet = true;
					return true;
				case "CommandLineParameters":
					m_CommandLineParameters = XmlUtil.ReadValue(reader, CommandLineParameters);
					CommandLineParametersSet = true;
					return true;
				case "CaptureOutput":
					m_CaptureOutput = XmlUtil.ReadValue(reader, CaptureOutput);
					CaptureOutputSet = true;
					return true;
				case "SuccessRange":
					m_SuccessRange = XmlUtil.ReadValue(reader, SuccessRange);
					SuccessRangeSet = true;
					return true;
				case "Script":
					// The helper assigns both m_Script and ScriptSet through out parameters, so
					// this case does not raise the flag itself.
					ReadRelatedDTO<ScriptDTO>(context, reader, "Script", out m_Script, out ScriptSet);
					return true;
				
			}
			return CustomReadXml(context, reader);
		}

		/// <summary>
		/// A task already listed in context.WrittenObjects is written only as a ref attribute
		/// holding its UniqueID, with nothing after it.
		/// </summary>
		public override void WriteXml(DTOSerializationContext context, System.Xml.XmlWriter writer)
		{
			if (context.WrittenObjects.Contains(this))
			{
				writer.WriteAttributeString("ref", UniqueID.ToString());
				return;
			}

			// The base class writes first. The IsReference check comes only after it, so a
			// reference still carries whatever the base class writes.
			base.WriteXml(context, writer);

			if (IsReference)
			{
				return;
			}

			// Only flagged values are written. Example: if a task had ScriptFile set and
			// MaxRunTime set, even to null, then exactly those two WriteValue calls run here, in
			// this order, and the other values are skipped.
			if (ScriptFileSet)
			{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ScriptFile", ScriptFile);
			}
			if (ScriptFileLanguageSet)
			{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ScriptFileLanguage", ScriptFileLanguage);
			}
			if (SuccessCriterionSet)
			{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "SuccessCriterion", SuccessCriterion);
			}
			if (MaxRunTimeSet)
			{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "MaxRunTime", MaxRunTime);
			}
			if (AllowUserInterfaceSet)
			{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "AllowUserInterface", AllowUserInterface);
			}
			if (ExitCodeCriterionSet)
			{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ExitCodeCriterion", ExitCodeCriterion);
			}
			if (SuccessMaxCodeSet)
			{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "SuccessMaxCode", SuccessMaxCode);
			}
			if (SuccessMinCodeSet)
			{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "SuccessMinCode", SuccessMinCode);
			}
			if (RunIsolatedSet)
			{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "RunIsolated", RunIsolated);
			}
			if (CommandLineParametersSet)
			{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "CommandLineParameters", CommandLineParameters);
			}
			if (CaptureOutputSet)
			{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "CaptureOutput", CaptureOutput);
			}
			if (SuccessRangeSet)
			{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "SuccessRange", SuccessRange);
			}
			// Script is the last generated value, written just before CustomWriteXml adds any
			// extra elements.
			if (ScriptSet)
			{
				WriteRelatedDTO(context, writer, "Script", Script);
			}
			CustomWriteXml(context, writer);
		}

		#endregion

	}
}
