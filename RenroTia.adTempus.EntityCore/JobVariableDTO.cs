/*
 * Holds a job variable as a data transfer object that records, for each field, whether it has been
 * assigned, and turns that state into XML and back. Reading goes through TryReadXml, which lets
 * the base class claim an element first, then matches the current element names, then falls back
 * to CustomReadXml for older names. WriteXml emits a bare reference for an instance already
 * written in the same context; otherwise it writes the base data, then only the fields whose flags
 * are set, then the value through CustomWriteXml. When TargetDTOVersion is below 500, the value
 * and description are written under older element names. The typed value accessors hand all
 * conversion to JobVariableHelper.
 */
using RenroTia.adTempus.Shared;
using System;
using System.Xml;
using System.Xml.Serialization;
using System.Runtime.Serialization;
using RenroTia.adTempus.Resources;

namespace RenroTia.adTempus.EntityCore
{
	public class JobVariableDTO : ADTObjectDTO, IXmlSerializable, IJobVariable
	{
		#region Member variables
		//--------------------------------
		private bool m_AddToEnvironment;
		/// <summary>
		/// Each public flag pairs with the backing field just above it. A property setter or
		/// TryReadXml sets it to true, and WriteXml skips any field whose flag is false. This
		/// separates an assigned default (false, null, Guid.Empty) from a field nobody assigned.
		/// Callers can also clear a flag by hand to leave that field out of the XML.
		/// </summary>
		public bool AddToEnvironmentSet;

		private string m_Name;
		public bool NameSet;

		private string m_VariableValue;
		public bool VariableValueSet;

		private string m_Caption;
		public bool CaptionSet;

		private JobVariableType m_VariableType;
		public bool VariableTypeSet;

		private System.Guid m_OwnerOID;
		public bool OwnerOIDSet;

		private string m_UserInterfaceExtensionID;
		public bool UserInterfaceExtensionIDSet;

		private bool m_HideValue;
		public bool HideValueSet;

		private JobVariableOverrideRule m_OverrideRule;
		public bool OverrideRuleSet;

		private JobVariableOverrideRule m_ExecutionOverrideRule;
		public bool ExecutionOverrideRuleSet;

		private bool m_PropagateInheritedValue;
		public bool PropagateInheritedValueSet;
		//--------------------------------
		#endregion

		#region Properties
		//-------------------------------- 
		//-- AddToEnvironment
		//--------------------------------
		public bool AddToEnvironment
		{
			get
			{
				return m_AddToEnvironment;
			}
			set
			{
				m_AddToEnvironment = value;
				// The flag is raised on every assignment, even when the new value equals the old
				// one or the type's default.
				AddToEnvironmentSet = true;
			}
		}
		//--------------------------------
		//-- End of AddToEnvironment
		//--------------------------------
		//--------------------------------
		//-- Name
		//--------------------------------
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
		//--------------------------------
		//-- End of Name
		//--------------------------------
		//--------------------------------
		//-- VariableValue
		//--------------------------------
		public string VariableValue
		{
			get
			{
				return m_VariableValue;
			}
			set
			{
				m_VariableValue = value;
				VariableValueSet = true;
			}
		}
		//--------------------------------
		//-- End of VariableValue
		//--------------------------------
		//--------------------------------
		//-- Caption
		//--------------------------------
		public string Caption
		{
			get
			{
				return m_Caption;
			}
			set
			{
				m_Caption = value;
				CaptionSet = true;
			}
		}
		//--------------------------------
		//-- End of Caption
		//--------------------------------
		//--------------------------------
		//-- VariableType
		//--------------------------------
		public JobVariableType VariableType
		{
			get
			{
				return m_VariableType;
			}
			set
			{
				m_VariableType = value;
				VariableTypeSet = true;
			}
		}
		//--------------------------------
		//-- End of VariableType
		//--------------------------------
		//--------------------------------
		//-- OwnerOID
		//--------------------------------
		public System.Guid OwnerOID
		{
			get
			{
				return m_OwnerOID;
			}
			set
			{
				m_OwnerOID = value;
				OwnerOIDSet = true;
			}
		}
		//--------------------------------
		//-- End of OwnerOID
		//--------------------------------
		//--------------------------------
		//-- UserInterfaceExtensionID
		//--------------------------------
		public string UserInterfaceExtensionID
		{
			get
			{
				return m_UserInterfaceExtensionID;
			}
			set
			{
				m_UserInterfaceExtensionID = value;
				UserInterfaceExtensionIDSet = true;
			}
		}
		//--------------------------------
		//-- End of UserInterfaceExtensionID
		//--------------------------------
		//--------------------------------
		//-- HideValue
		//--------------------------------
		public bool HideValue
		{
			get
			{
				return m_HideValue;
			}
			set
			{
				m_HideValue = value;
				HideValueSet = true;
			}
		}
		//--------------------------------
		//-- End of HideValue
		//--------------------------------
		//--------------------------------
		//-- OverrideRule
		//--------------------------------
		public JobVariableOverrideRule OverrideRule
		{
			get
			{
				return m_OverrideRule;
			}
			set
			{
				m_OverrideRule = value;
				OverrideRuleSet = true;
			}
		}
		//--------------------------------
		//-- End of OverrideRule
		//--------------------------------
		//--------------------------------
		//-- ExecutionOverrideRule
		//--------------------------------
		public JobVariableOverrideRule ExecutionOverrideRule
		{
			get
			{
				return m_ExecutionOverrideRule;
			}
			set
			{
				m_ExecutionOverrideRule = value;
				ExecutionOverrideRuleSet = true;
			}
		}
		//--------------------------------
		//-- End of ExecutionOverrideRule
		//--------------------------------
		//--------------------------------
		//-- PropagateInheritedValue
		//--------------------------------
		public bool PropagateInheritedValue
		{
			get
			{
				return m_PropagateInheritedValue;
			}
			set
			{
				m_PropagateInheritedValue = value;
				PropagateInheritedValueSet = true;
			}
		}
		//--------------------------------
		//-- End of PropagateInheritedValue
		//--------------------------------
		//--------------------------------
		#endregion

		#region Constructor

		public JobVariableDTO()
		{
			// Assigns through the properties rather than the fields, so every new instance starts
			// with OverrideRuleSet and ExecutionOverrideRuleSet already true.
			InitializeDefaultValues();
		}

		private void InitializeDefaultValues()
		{
			// Since both flags are true from construction, a DTO that is not a reference writes
			// both override elements even if the caller never touches them.
			OverrideRule = JobVariableOverrideRule.OverrideDef;
			ExecutionOverrideRule = JobVariableOverrideRule.OverrideDef;
		}


		#endregion //Constructor

		#region ADTObjectDTO implementation

		/// <summary>
		/// Class key (i.e. JobController, MessagingChannel)
		/// </summary>
		public override string ClassKeyName { get { return "JobVariable"; } }
		//--------------------------------
		/// <summary>
		/// Class id
		/// </summary>
		[XmlIgnore]
		[IgnoreDataMember]
		public override ClassID CID
		{
			get
			{
				return ClassID.JobVariable;
			}
		}


		protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
		{
			// The base class gets the first chance at each element. A name it consumes never
			// reaches the cases below.
			if (base.TryReadXml(context, reader))
				return true;

			// Each case writes the backing field and its flag directly. The current property value
			// goes in as the second argument; for the override rules that is OverrideDef, set by
			// the constructor.
			switch (reader.LocalName)
			{
				case "AddToEnvironment":
					m_AddToEnvironment = XmlUtil.ReadValue(reader, AddToEnvironment); 
					AddToEnvironmentSet = true;
					return true;
				case "Name":
					m_Name = XmlUtil.ReadValue(reader, Name); 
					NameSet = true;
					return true;
				// Because this case matches first, CustomReadXml's own VariableValue case is never
				// reached through this method.
				case "VariableValue":
					m_VariableValue = XmlUtil.ReadValue(reader, VariableValue); 
					VariableValueSet = true;
					return true;
				case "Caption":
					m_Caption = XmlUtil.ReadValue(reader, Caption); 
					CaptionSet = true;
					return true;
				case "VariableType":
					m_VariableType = XmlUtil.ReadValue<JobVariableType>(reader, VariableType); 
					VariableTypeSet = true;
					return true;
				case "OwnerOID":
					m_OwnerOID = XmlUtil.ReadValue(reader, OwnerOID); 
					OwnerOIDSet = true;
					return true;
				case "UserInterfaceExtensionID":
					m_UserInterfaceExtensionID = XmlUtil.ReadValue(reader, UserInterfaceExtensionID); 
					UserInterfaceExtensionIDSet = true;
					return true;
				case "HideValue":
					m_HideValue = XmlUtil.ReadValue(reader, HideValue); 
					HideValueSet = true;
					return true;
				case "OverrideRule":
					m_OverrideRule = XmlUtil.ReadValue<JobVariableOverrideRule>(reader, OverrideRule); 
					OverrideRuleSet = true;
					return true;
				case "ExecutionOverrideRule":
					m_ExecutionOverrideRule = XmlUtil.ReadValue<JobVariableOverrideRule>(reader, ExecutionOverrideRule); 
					ExecutionOverrideRuleSet = true;
					return true;
				case "PropagateInheritedValue":
					m_PropagateInheritedValue = XmlUtil.ReadValue(reader, PropagateInheritedValue); 
					PropagateInheritedValueSet = true;
					return true;
				// Names not matched here, such as the older Value and Documentation, fall through
				// to CustomReadXml.
				default: return CustomReadXml(context, reader);
			}
		}

		/// <summary>
		/// writes object in XML format to a given XML writer
		/// </summary>
		/// <param name="writer">xml writer where to write the DTO</param>
		public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
		{
			// If an earlier write in this context recorded this instance, only a ref attribute
			// carrying UniqueID is written. This keeps a shared or cyclic object from being
			// serialized twice. The method returns before the base writes anything.
			if (context.WrittenObjects.Contains(this))
			{
				writer.WriteAttributeString("ref", UniqueID.ToString());
				return;
			}

			base.WriteXml(context, writer);

			// A reference DTO stops after the base output, so none of its own fields are written.
			if (IsReference)
				return;

			// Fields are written in this fixed order. VariableValue is left out here and written
			// later by CustomWriteXml, which picks its element name from TargetDTOVersion.
			if (AddToEnvironmentSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "AddToEnvironment", this.AddToEnvironment);
			if (NameSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "Name", this.Name);
			if (CaptionSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "Caption", this.Caption);
			if (VariableTypeSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "VariableType", this.VariableType);
			if (OwnerOIDSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "OwnerOID", this.OwnerOID);
			if (UserInterfaceExtensionIDSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "UserInterfaceExtensionID", this.UserInterfaceExtensionID);
			if (HideValueSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "HideValue", this.HideValue);
			if (OverrideRuleSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "OverrideRule", this.OverrideRule);
			if (ExecutionOverrideRuleSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "ExecutionOverrideRule", this.ExecutionOverrideRule);
			if (PropagateInheritedValueSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "PropagateInheritedValue", this.PropagateInheritedValue);

			CustomWriteXml(context, writer);
		}

		/// <summary>
		/// Builds the copy through property setters, so each listed field's flag is true in the
		/// clone even if it was false in the source; a never-assigned Name, for example, comes
		/// across as a set null. Value = Value copies VariableValue through the alias property.
		/// Only the fields in the initializer are carried over, and TargetDTOVersion is copied so
		/// the clone serializes the same way.
		/// </summary>
		public JobVariableDTO Clone()
		{
			return new JobVariableDTO()
			{
				TargetDTOVersion = this.TargetDTOVersion,
				Name = Name,
				Value = Value,
				VariableType = VariableType,
				Caption = Caption,
				Description = Description,
				AddToEnvironment = AddToEnvironment,
				HideValue = HideValue,
				UserInterfaceExtensionID = UserInterfaceExtensionID,
				OverrideRule = OverrideRule,
				ExecutionOverrideRule = ExecutionOverrideRule
			};
		}

		/// <summary>
		/// Reads the older element names. Documentation becomes Description and forces
		/// DescriptionTextType to TextType.Text. Value is read as another name for VariableValue,
		/// so XML from either format loads into the same field.
		/// </summary>
		protected override bool CustomReadXml(DTOSerializationContext context, XmlReader reader)
		{
			switch (reader.LocalName)
			{
				case "Documentation":
					this.Description = XmlUtil.ReadValue(reader, Description);
					this.DescriptionTextType = TextType.Text;
					return true;
				case "VariableValue":
				case "Value":
					m_VariableValue = XmlUtil.ReadValue(reader, VariableValue);
					VariableValueSet = true;
					return true;
				default:
					return base.CustomReadXml(context, reader);
			}
		}

		protected override void CustomWriteXml(DTOSerializationContext context, XmlWriter writer)
		{
			// Nothing is written when the value was never assigned, so a null value that was never
			// set leaves no element behind.
			if (VariableValueSet)
			{
				// The element name depends on the target version: at TargetDTOVersion 499 the
				// value goes out as a Value element, and at 500 or above as a VariableValue
				// element. CustomReadXml accepts both names, so either output reads back.
				if (TargetDTOVersion < 500)
					XmlUtil.WriteValue(writer, TargetDTOVersion, "Value", VariableValue);
				else
					XmlUtil.WriteValue(writer, TargetDTOVersion, "VariableValue", VariableValue);
			}

			// The base custom output comes after the value element, so the value always precedes
			// whatever the base appends.
			base.CustomWriteXml(context, writer);
		}

		protected override void WriteDescription(DTOSerializationContext context, XmlWriter writer)
		{
			// Below version 500 the description is written as a Documentation element, matching
			// the name CustomReadXml reads back. From 500 upward the base class writes it.
			if (TargetDTOVersion < 500)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "Documentation", this.Description);
			else
				base.WriteDescription(context, writer);
		}

		#endregion //ADTObjectDTO implementation

		#region IJobVariable
		//------------------------------------
		public string Value
		{
			// Value is an alias for VariableValue, so assigning it also sets VariableValueSet.
			get
			{
				return VariableValue;
			} 
			set
			{
				VariableValue = value;
			}
		}
		//------------------------------------
		[XmlIgnore]
		[IgnoreDataMember]
		public string StringValue
		{
			get
			{
				return Value;
			}
			set
			{
				// Assigning a string also sets VariableType to String, which raises
				// VariableTypeSet as well.
				Value = value;
				VariableType = JobVariableType.String;
			}
		}
		//------------------------------------
		[XmlIgnore]
		[IgnoreDataMember]
		public int? IntegerValue
		{
			get
			{
				// Each typed accessor passes this instance to JobVariableHelper, which does the
				// conversion to and from the stored string. The XmlIgnore and IgnoreDataMember
				// attributes keep these views from being serialized on their own, since they all
				// share the one VariableValue.
				return JobVariableHelper.GetIntegerValue(this);
			}
			set
			{
				JobVariableHelper.SetIntegerValue(this, value);
			}
		}
		//------------------------------------
		[XmlIgnore]
		[IgnoreDataMember]
		public decimal? DecimalValue
		{
			get
			{
				return JobVariableHelper.GetDecimalValue(this);
			}
			set
			{
				JobVariableHelper.SetDecimalValue(this, value);
			}
		}
		//------------------------------------
		[XmlIgnore]
		[IgnoreDataMember]
		public DateTime? DateTimeValue
		{
			get
			{
				return JobVariableHelper.GetDateTimeValue(this);
			}
			set
			{
				JobVariableHelper.SetDateTimeValue(this, value);
			}
		}
		//------------------------------------
		[XmlIgnore]
		[IgnoreDataMember]
		public DateTime? DateValue
		{
			get
			{
				return JobVariableHelper.GetDateValue(this);
			}
			set
			{
				JobVariableHelper.SetDateValue(this, value);
			}
		}
		//------------------------------------
		[XmlIgnore]
		[IgnoreDataMember]
		public DateTime? TimeValue
		{
			get
			{
				return JobVariableHelper.GetTimeValue(this);
			}
			set
			{
				JobVariableHelper.SetTimeValue(this, value);
			}
		}
		//------------------------------------
		[XmlIgnore]
		[IgnoreDataMember]
		public bool? BooleanValue
		{
			get
			{
				return JobVariableHelper.GetBooleanValue(this);
			}
			set
			{
				JobVariableHelper.SetBooleanValue(this, value);
			}
		}
		//------------------------------------
		[XmlIgnore]
		[IgnoreDataMember]
		public object ValueAsObject
		{
			get
			{
				// Read-only. The helper works out the object from the current value and type.
				return JobVariableHelper.ValueAsObject(this);
			}
		}
		//------------------------------------
		public bool TrySet(JobVariableType varType, string newValue)
		{
			// Returns the helper's result unchanged, so whether the value or type changes when
			// newValue does not fit varType is decided entirely by JobVariableHelper.
			return JobVariableHelper.TrySet(this, varType, newValue);
		}
		//------------------------------------
		#endregion //IJobVariable
	}
}
