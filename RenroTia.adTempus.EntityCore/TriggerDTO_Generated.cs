/*
 * Holds a trigger's scalar settings and its links to a job, a selection script and job variables,
 * and carries them to and from XML. Each value has a public companion flag that its setter or the
 * reader turns on. WriteXml emits only flagged values, so an object built or read with some fields
 * absent serializes back without them. Reading goes through TryReadXml one element at a time,
 * trying the base class first and CustomReadXml last. Writing shortcuts to a ref attribute for
 * objects the context has already written, and stops after the base identity for reference-only
 * objects.
 */
using System.Xml;
using RenroTia.adTempus.Shared;


namespace RenroTia.adTempus.EntityCore
{
    public abstract partial class TriggerDTO: ADTObjectDTO, System.Xml.Serialization.IXmlSerializable
    {
    
    private string m_Name;
			/// <summary>
			/// This flag is a public field, so callers can clear it to keep an assigned Name out of
			/// the next WriteXml; the same holds for every other Set flag here.
			/// </summary>
			public bool NameSet;
		private int m_MinimumInterval;
			public bool MinimumIntervalSet;
		private bool m_Enabled;
			public bool EnabledSet;
		private string m_UserInterfaceExtensionID;
			public bool UserInterfaceExtensionIDSet;
		private string m_UserInterfaceExtensionData;
			public bool UserInterfaceExtensionDataSet;
		private string m_DescriptionOverride;
			public bool DescriptionOverrideSet;
		private bool m_IgnoreExclusionPeriods;
			public bool IgnoreExclusionPeriodsSet;
		#region Getters And Setters
            public string Name
            {
                get { return m_Name; }
                // Any assignment, including null or an unchanged value, marks the field as set,
                // and the property offers no way to unset it.
                set { m_Name = value; NameSet = true; }
            }
            public int MinimumInterval
            {
                get { return m_MinimumInterval; }
                set { m_MinimumInterval = value; MinimumIntervalSet = true; }
            }
            public bool Enabled
            {
                get { return m_Enabled; }
                set { m_Enabled = value; EnabledSet = true; }
            }
            public string UserInterfaceExtensionID
            {
                get { return m_UserInterfaceExtensionID; }
                set { m_UserInterfaceExtensionID = value; UserInterfaceExtensionIDSet = true; }
            }
            public string UserInterfaceExtensionData
            {
                get { return m_UserInterfaceExtensionData; }
                set { m_UserInterfaceExtensionData = value; UserInterfaceExtensionDataSet = true; }
            }
            public string DescriptionOverride
            {
                get { return m_DescriptionOverride; }
                set { m_DescriptionOverride = value; DescriptionOverrideSet = true; }
            }
            public bool IgnoreExclusionPeriods
            {
                get { return m_IgnoreExclusionPeriods; }
                set { m_IgnoreExclusionPeriods = value; IgnoreExclusionPeriodsSet = true; }
            }
		#endregion
        
        /// <summary>
        /// In this file these fields are assigned only by ReadRelatedDTO or ReadRelatedCollection,
        /// which fill both the field and its flag through out parameters.
        /// </summary>
        private JobDTO m_Job;
        public bool JobSet;
        private ScriptDTO m_SelectionScript;
        public bool SelectionScriptSet;
        private DTOCollection<JobVariableDTO> m_JobVariables;
        public bool JobVariablesSet;

		/// <summary>
		/// Every flag starts false, so a fresh instance writes nothing beyond what the base class
		/// writes.
		/// </summary>
		public TriggerDTO()
		{
		}
        		#region XmlSerializable
		/// <summary>
		/// Base elements are tried first; names not matched here go to CustomReadXml so subclasses
		/// and extensions can claim them.
		/// </summary>
		override protected bool TryReadXml(DTOSerializationContext context, XmlReader reader)
		{
			// Base elements win: if the base class consumes an element with one of the names
			// below, that case never runs.
			if (base.TryReadXml(context, reader))
			{
				return true;
			}
			// Only the local name is matched, so an element's namespace prefix does not change
			// which case runs, and elements are accepted in any order.
			switch(reader.LocalName)
			{
				                case "Name":
                    // The current value is passed so that its static type picks which ReadValue
                    // form runs: string here, int for MinimumInterval, bool for Enabled. The field
                    // is written directly and the flag is set by hand, matching what the setter
                    // would do.
                    m_Name = XmlUtil.ReadValue(reader, Name);
                    NameSet = true;
                    return true;
    				                case "MinimumInterval":
                    m_MinimumInterval = XmlUtil.ReadValue(reader, MinimumInterval);
                    MinimumIntervalSet = true;
                    return true;
    				                case "Enabled":
                    m_Enabled = XmlUtil.ReadValue(reader, Enabled);
                    EnabledSet = true;
                    return true;
    				                case "UserInterfaceExtensionID":
                    m_UserInterfaceExtensionID = XmlUtil.ReadValue(reader, UserInterfaceExtensionID);
                    UserInterfaceExtensionIDSet = true;
                    return true;
    				                case "UserInterfaceExtensionData":
                    m_UserInterfaceExtensionData = XmlUtil.ReadValue(reader, UserInterfaceExtensionData);
                    UserInterfaceExtensionDataSet = true;
                    return true;
    				                case "DescriptionOverride":
                    m_DescriptionOverride = XmlUtil.ReadValue(reader, DescriptionOverride);
                    DescriptionOverrideSet = true;
                    return true;
    				                case "IgnoreExclusionPeriods":
                    m_IgnoreExclusionPeriods = XmlUtil.ReadValue(reader, IgnoreExclusionPeriods);
                    IgnoreExclusionPeriodsSet = true;
                    return true;
    				                case "Job":
                    // The related Job is resolved through the serialization context, which also
                    // sets JobSet.
                    this.ReadRelatedDTO<JobDTO>(context, reader, "Job", out m_Job, out JobSet);
                    return true;
    				                case "SelectionScript":
                    this.ReadRelatedDTO<ScriptDTO>(context, reader, "SelectionScript", out m_SelectionScript, out SelectionScriptSet);
                    return true;
    				                case "JobVariables":
                    this.ReadRelatedCollection<JobVariableDTO>(context, reader, "JobVariables", out m_JobVariables, out JobVariablesSet);
                    return true;
    				default:
					// Returning CustomReadXml's result tells the caller whether any handler
					// claimed the element.
					return CustomReadXml(context, reader);
			}
		}
		/// <summary>
		/// An object already written in this pass emits only a ref attribute with its UniqueID, so
		/// a job and its triggers can point at each other without looping.
		/// </summary>
		override public void WriteXml(DTOSerializationContext context, XmlWriter writer)
		{
			// This check runs before base.WriteXml, so a repeat occurrence writes only the
			// attribute. The attribute call needs the writer to still be inside the start tag,
			// before any content.
			if(context.WrittenObjects.Contains(this))
			{
				writer.WriteAttributeString("ref", this.UniqueID.ToString());
				return;
			}
			base.WriteXml(context, writer);
			// For a reference-only trigger the identity written by the base is enough, so no
			// fields follow.
			if(IsReference)
			{
				return;
			}
			// Only fields that were assigned or read are written; an unset Enabled or
			// MinimumInterval never appears as false or 0.
			if (NameSet)
			{
				// Elements are written in this fixed order, Name first and JobVariables last,
				// although TryReadXml reads them in any order.
				XmlUtil.WriteValue(writer, TargetDTOVersion, "Name", Name);
			}
			if (MinimumIntervalSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "MinimumInterval", MinimumInterval);
			}
			if (EnabledSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "Enabled", Enabled);
			}
			if (UserInterfaceExtensionIDSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "UserInterfaceExtensionID", UserInterfaceExtensionID);
			}
			if (UserInterfaceExtensionDataSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "UserInterfaceExtensionData", UserInterfaceExtensionData);
			}
			if (DescriptionOverrideSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "DescriptionOverride", DescriptionOverride);
			}
			if (IgnoreExclusionPeriodsSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "IgnoreExclusionPeriods", IgnoreExclusionPeriods);
			}
			// A null Job still gets its element written when JobSet is true, leaving
			// WriteRelatedDTO to handle the null.
			if (JobSet)
			{
                WriteRelatedDTO(context, writer, "Job", this.Job);
			}
			if(SelectionScriptSet)
			{
                WriteRelatedDTO(context, writer, "SelectionScript", this.SelectionScript);
			}
			if (JobVariablesSet)
			{
                // As with Job, only the flag is checked here, so a null JobVariables is still
                // passed on when JobVariablesSet is true.
                this.WriteRelatedCollection<JobVariableDTO>(context, writer, "JobVariables", this.JobVariables);
			}
		}
		#endregion
        
        
    }
}
