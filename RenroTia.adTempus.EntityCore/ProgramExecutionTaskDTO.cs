/*
 * Holds the settings of a task step that runs a program, with each value paired to a public Set
 * flag that its setter raises. TryReadXml is handed one XML element at a time: the base class gets
 * it first, then the switch matches it by local name, and anything left goes to CustomReadXml.
 * WriteXml has two outcomes. If the context's WrittenObjects already holds this instance, it
 * writes only a "ref" attribute. Otherwise it writes the base fields, then every flagged scalar,
 * then the flagged script DTOs, then CustomWriteXml output. The flags are the only record of which
 * values take part, so a maintainer adding a field must add the flag, the setter, the read case
 * and the write line together.
 */
using System;
using System.Runtime.Serialization;
using System.Xml;
using System.Xml.Serialization;

using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
	/// <summary>
	/// Program-running task step. Each field has a "Set" flag, so only values that were assigned or
	/// read are written back.
	/// </summary>
	public class ProgramExecutionTaskDTO : TaskDTO, IXmlSerializable
	{
		/// <summary>
		/// Every backing field here follows one pattern: a private value, a public bool flag, and a
		/// property setter that raises the flag. For example, on a new instance, Priority = some
		/// value sets PrioritySet, and WriteXml then emits a Priority element and no other scalar
		/// element.
		/// </summary>
		private string m_CommandLineParameters;
		public bool CommandLineParametersSet;
		private string m_ExecutionTarget;
		public bool ExecutionTargetSet;
		private ProcessPriority m_Priority;
		public bool PrioritySet;
		private string m_StartupDirectory;
		public bool StartupDirectorySet;
		private SuccessCriterion m_SuccessCriterion;
		public bool SuccessCriterionSet;
		private ExitCodeTestType m_ExitCodeCriterion;
		public bool ExitCodeCriterionSet;
		/// <summary>
		/// The nullable codes let "set to null" be told apart from "never set": SuccessMaxCodeSet
		/// can be true while the value is null.
		/// </summary>
		private int? m_SuccessMaxCode;
		public bool SuccessMaxCodeSet;
		private int? m_SuccessMinCode;
		public bool SuccessMinCodeSet;
		private int? m_MaxRunTime;
		public bool MaxRunTimeSet;
		private WaitOptions m_WaitOptions;
		public bool WaitOptionsSet;
		private int? m_WaitLimit;
		public bool WaitLimitSet;
		/// <summary>
		/// For a plain bool the default false cannot be told apart from an assigned false.
		/// SkipIfAlreadyRunningSet is the only thing that decides whether false is written.
		/// </summary>
		private bool m_SkipIfAlreadyRunning;
		public bool SkipIfAlreadyRunningSet;
		private string m_CustomUIClass;
		public bool CustomUIClassSet;
		private string m_CustomData;
		public bool CustomDataSet;
		private ConsoleCaptureOptions m_ConsoleCaptureOptions;
		public bool ConsoleCaptureOptionsSet;
		/// <summary>
		/// BatchScriptOID is stored apart from the BatchScript DTO below; the two are read and
		/// written independently, and nothing here keeps them in step.
		/// </summary>
		private Guid? m_BatchScriptOID;
		public bool BatchScriptOIDSet;
		private bool m_BatchScriptAutoCheckpoint;
		public bool BatchScriptAutoCheckpointSet;
		private string m_SuccessRange;
		public bool SuccessRangeSet;

		/// <summary>
		/// Getters only return the backing field and never touch a flag. Reading a property
		/// therefore never adds it to the XML output.
		/// </summary>
		public string CommandLineParameters
		{
			get { return m_CommandLineParameters; }
			set { m_CommandLineParameters = value; CommandLineParametersSet = true; }
		}
		public string ExecutionTarget
		{
			get { return m_ExecutionTarget; }
			set { m_ExecutionTarget = value; ExecutionTargetSet = true; }
		}
		public ProcessPriority Priority
		{
			get { return m_Priority; }
			set { m_Priority = value; PrioritySet = true; }
		}
		public string StartupDirectory
		{
			get { return m_StartupDirectory; }
			set { m_StartupDirectory = value; StartupDirectorySet = true; }
		}
		public SuccessCriterion SuccessCriterion
		{
			get { return m_SuccessCriterion; }
			set { m_SuccessCriterion = value; SuccessCriterionSet = true; }
		}
		public ExitCodeTestType ExitCodeCriterion
		{
			get { return m_ExitCodeCriterion; }
			set { m_ExitCodeCriterion = value; ExitCodeCriterionSet = true; }
		}
		public int? SuccessMaxCode
		{
			get { return m_SuccessMaxCode; }
			set { m_SuccessMaxCode = value; SuccessMaxCodeSet = true; }
		}
		public int? SuccessMinCode
		{
			get { return m_SuccessMinCode; }
			set { m_SuccessMinCode = value; SuccessMinCodeSet = true; }
		}
		public int? MaxRunTime
		{
			get { return m_MaxRunTime; }
			set { m_MaxRunTime = value; MaxRunTimeSet = true; }
		}
		public WaitOptions WaitOptions
		{
			get { return m_WaitOptions; }
			set { m_WaitOptions = value; WaitOptionsSet = true; }
		}
		public int? WaitLimit
		{
			get { return m_WaitLimit; }
			set { m_WaitLimit = value; WaitLimitSet = true; }
		}
		public bool SkipIfAlreadyRunning
		{
			get { return m_SkipIfAlreadyRunning; }
			set { m_SkipIfAlreadyRunning = value; SkipIfAlreadyRunningSet = true; }
		}
		public string CustomUIClass
		{
			get { return m_CustomUIClass; }
			set { m_CustomUIClass = value; CustomUIClassSet = true; }
		}
		public string CustomData
		{
			get { return m_CustomData; }
			set { m_CustomData = value; CustomDataSet = true; }
		}
		public ConsoleCaptureOptions ConsoleCaptureOptions
		{
			get { return m_ConsoleCaptureOptions; }
			set { m_ConsoleCaptureOptions = value; ConsoleCaptureOptionsSet = true; }
		}
		public Guid? BatchScriptOID
		{
			get { return m_BatchScriptOID; }
			set { m_BatchScriptOID = value; BatchScriptOIDSet = true; }
		}
		public bool BatchScriptAutoCheckpoint
		{
			get { return m_BatchScriptAutoCheckpoint; }
			set { m_BatchScriptAutoCheckpoint = value; BatchScriptAutoCheckpointSet = true; }
		}
		public string SuccessRange
		{
			get { return m_SuccessRange; }
			set { m_SuccessRange = value; SuccessRangeSet = true; }
		}
		/// <summary>
		/// Every flag starts false. A fresh instance writes only the base fields and whatever
		/// CustomWriteXml adds.
		/// </summary>
		public ProgramExecutionTaskDTO() : base()
		{
		}

		public override string ClassKeyName
		{
			get { return "ProgramExecutionTask"; }
		}

		/// <summary>
		/// The attributes keep CID out of both DataContract and XmlSerializer output. Its value is
		/// fixed per class, so it is never read back from data.
		/// </summary>
		[IgnoreDataMember]
		[XmlIgnore()]
		public override ClassID CID => ClassID.ProgramExecutionTask;
        /// <summary>
        /// The related script DTOs go through ReadRelatedDTO and WriteRelatedDTO, not XmlUtil, so
        /// shared instances can come out as references.
        /// </summary>
        private ScriptDTO m_BatchScript;
		/// <summary>
		/// As with the scalars, assigning null still raises the Set flag. WriteXml then calls
		/// WriteRelatedDTO with a null value for that element name.
		/// </summary>
		public bool BatchScriptSet;
        private ScriptDTO m_CommandLineScript;
		public bool CommandLineScriptSet;
        private ScriptDTO m_SuccessRuleScript;
		public bool SuccessRuleScriptSet;
        public ScriptDTO BatchScript
        {
            get { return m_BatchScript; }
            set { m_BatchScript = value; BatchScriptSet = true; }
        }
        public ScriptDTO CommandLineScript
        {
            get { return m_CommandLineScript; }
            set { m_CommandLineScript = value; CommandLineScriptSet = true; }
        }
        public ScriptDTO SuccessRuleScript
        {
            get { return m_SuccessRuleScript; }
            set { m_SuccessRuleScript = value; SuccessRuleScriptSet = true; }
        }

        /// <summary>
        /// Returns true when the current element was consumed by the base class, by a case below,
        /// or by CustomReadXml. A false result can only come from CustomReadXml.
        /// </summary>
        protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
		{
			// The base class is tried first; an element name that it also handles never reaches
			// the cases below.
			if (base.TryReadXml(context, reader)) return true;
			// Matching uses LocalName, so any namespace prefix is ignored. The comparison is
			// case-sensitive: an element named "priority" would not match and would go to
			// CustomReadXml.
			switch (reader.LocalName)
			{
				// Each case passes the current value as the ReadValue fallback and then raises the
				// field's Set flag.
				case "CommandLineParameters": m_CommandLineParameters = XmlUtil.ReadValue(reader, CommandLineParameters); CommandLineParametersSet = true; return true;
				case "ExecutionTarget": m_ExecutionTarget = XmlUtil.ReadValue(reader, ExecutionTarget); ExecutionTargetSet = true; return true;
				case "Priority": m_Priority = XmlUtil.ReadValue<ProcessPriority>(reader, Priority); PrioritySet = true; return true;
				case "StartupDirectory": m_StartupDirectory = XmlUtil.ReadValue(reader, StartupDirectory); StartupDirectorySet = true; return true;
				case "SuccessCriterion": m_SuccessCriterion = XmlUtil.ReadValue<SuccessCriterion>(reader, SuccessCriterion); SuccessCriterionSet = true; return true;
				case "ExitCodeCriterion": m_ExitCodeCriterion = XmlUtil.ReadValue<ExitCodeTestType>(reader, ExitCodeCriterion); ExitCodeCriterionSet = true; return true;
				// The fallback argument is the nullable property. A null current value can
				// therefore come back unchanged, and SuccessMaxCodeSet is still raised.
				case "SuccessMaxCode": m_SuccessMaxCode = XmlUtil.ReadValue(reader, SuccessMaxCode); SuccessMaxCodeSet = true; return true;
				case "SuccessMinCode": m_SuccessMinCode = XmlUtil.ReadValue(reader, SuccessMinCode); SuccessMinCodeSet = true; return true;
				case "MaxRunTime": m_MaxRunTime = XmlUtil.ReadValue(reader, MaxRunTime); MaxRunTimeSet = true; return true;
				case "WaitOptions": m_WaitOptions = XmlUtil.ReadValue<WaitOptions>(reader, WaitOptions); WaitOptionsSet = true; return true;
				case "WaitLimit": m_WaitLimit = XmlUtil.ReadValue(reader, WaitLimit); WaitLimitSet = true; return true;
				case "SkipIfAlreadyRunning": m_SkipIfAlreadyRunning = XmlUtil.ReadValue(reader, SkipIfAlreadyRunning); SkipIfAlreadyRunningSet = true; return true;
				case "CustomUIClass": m_CustomUIClass = XmlUtil.ReadValue(reader, CustomUIClass); CustomUIClassSet = true; return true;
				case "CustomData": m_CustomData = XmlUtil.ReadValue(reader, CustomData); CustomDataSet = true; return true;
				case "ConsoleCaptureOptions": m_ConsoleCaptureOptions = XmlUtil.ReadValue<ConsoleCaptureOptions>(reader, ConsoleCaptureOptions); ConsoleCaptureOptionsSet = true; return true;
				case "BatchScriptOID": m_BatchScriptOID = XmlUtil.ReadValue(reader, BatchScriptOID); BatchScriptOIDSet = true; return true;
				case "BatchScriptAutoCheckpoint": m_BatchScriptAutoCheckpoint = XmlUtil.ReadValue(reader, BatchScriptAutoCheckpoint); BatchScriptAutoCheckpointSet = true; return true;
				case "SuccessRange": m_SuccessRange = XmlUtil.ReadValue(reader, SuccessRange); SuccessRangeSet = true; return true;
				// ReadRelatedDTO fills both the field and its Set flag through out parameters, so
				// the flag follows whatever that helper decides.
				case "BatchScript": ReadRelatedDTO(context, reader, "BatchScript", out m_BatchScript, out BatchScriptSet); return true;
				case "CommandLineScript": ReadRelatedDTO(context, reader, "CommandLineScript", out m_CommandLineScript, out CommandLineScriptSet); return true;
				case "SuccessRuleScript": ReadRelatedDTO(context, reader, "SuccessRuleScript", out m_SuccessRuleScript, out SuccessRuleScriptSet); return true;
				// Unknown element names go to CustomReadXml, whose result reports whether the
				// element was consumed.
				default: return CustomReadXml(context, reader);
			}
		}
		/// <summary>
		/// Both the "ref" attribute and base.WriteXml run before any child element of this object
		/// is written. An XmlWriter accepts attributes only before element content, so this order
		/// must be kept.
		/// </summary>
		public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
		{
			// Repeat visits write only a "ref" attribute with UniqueID; all of the body below is
			// skipped.
			if (context.WrittenObjects.Contains(this)) { writer.WriteAttributeString("ref", UniqueID.ToString()); return; }
			// The base fields are written before IsReference is tested. A reference-only object
			// still carries them, while none of the fields below are written.
			base.WriteXml(context, writer);
			// Reference-only objects carry just the base fields.
			if (IsReference) return;

			// The write order follows the field list; scalar values come before the related script
			// DTOs, and CustomWriteXml always comes last.
			if (CommandLineParametersSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "CommandLineParameters", CommandLineParameters);
			if (ExecutionTargetSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "ExecutionTarget", ExecutionTarget);
			if (PrioritySet) XmlUtil.WriteValue(writer, TargetDTOVersion, "Priority", Priority);
			if (StartupDirectorySet) XmlUtil.WriteValue(writer, TargetDTOVersion, "StartupDirectory", StartupDirectory);
			if (SuccessCriterionSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "SuccessCriterion", SuccessCriterion);
			if (ExitCodeCriterionSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "ExitCodeCriterion", ExitCodeCriterion);
			// A nullable code that was set to null still passes its flag test. Null is then handed
			// to WriteValue, which keeps "cleared" distinct from "untouched".
			if (SuccessMaxCodeSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "SuccessMaxCode", SuccessMaxCode);
			if (SuccessMinCodeSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "SuccessMinCode", SuccessMinCode);
			if (MaxRunTimeSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "MaxRunTime", MaxRunTime);
			if (WaitOptionsSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "WaitOptions", WaitOptions);
			if (WaitLimitSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "WaitLimit", WaitLimit);
			if (SkipIfAlreadyRunningSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "SkipIfAlreadyRunning", SkipIfAlreadyRunning);
			if (CustomUIClassSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "CustomUIClass", CustomUIClass);
			if (CustomDataSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "CustomData", CustomData);
			if (ConsoleCaptureOptionsSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "ConsoleCaptureOptions", ConsoleCaptureOptions);
			// BatchScriptOID and the BatchScript DTO are tested separately. Either one, both or
			// neither may appear in the output.
			if (BatchScriptOIDSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "BatchScriptOID", BatchScriptOID);
			if (BatchScriptAutoCheckpointSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "BatchScriptAutoCheckpoint", BatchScriptAutoCheckpoint);
			if (SuccessRangeSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "SuccessRange", SuccessRange);
			// If one ScriptDTO instance is assigned to two of these properties, each flagged
			// property calls WriteRelatedDTO with it. Whether the second write is shortened
			// depends on what the shared context already records.
			if (BatchScriptSet) WriteRelatedDTO(context, writer, "BatchScript", BatchScript);
			if (CommandLineScriptSet) WriteRelatedDTO(context, writer, "CommandLineScript", CommandLineScript);
			if (SuccessRuleScriptSet) WriteRelatedDTO(context, writer, "SuccessRuleScript", SuccessRuleScript);
			// Elements written here come back through TryReadXml. They reach CustomReadXml only if
			// their names match neither a case above nor a base-class element.
			CustomWriteXml(context, writer);
		}
	}
}
