/*
 * Carries the plain-valued settings of a variable condition and moves them to and from XML. It
 * holds no related DTOs, so reading and writing go through XmlUtil alone. The ConditionDTO base
 * chain reads and writes its own part first. After that, each member is written only when its Set
 * flag was raised by a setter or by TryReadXml.
 */
using System.Xml;
using RenroTia.adTempus.Shared;


namespace RenroTia.adTempus.EntityCore
{
    public partial class VariableConditionDTO: ConditionDTO, System.Xml.Serialization.IXmlSerializable
    {
    
    /// <summary>
    /// Each field has a public Set flag recording whether it was assigned, since default values
    /// such as null or false cannot show that.
    /// </summary>
    private string m_TargetVariable;
			public bool TargetVariableSet;
		private string m_CompareToValue;
			public bool CompareToValueSet;
		private ComparisonOperator m_ComparisonOperator;
			public bool ComparisonOperatorSet;
		private TextMatchRule m_TextMatchRule;
			public bool TextMatchRuleSet;
		private bool m_UseRegularExpression;
			public bool UseRegularExpressionSet;
		private JobVariableType m_VariableType;
			public bool VariableTypeSet;
		#region Getters And Setters
            public string TargetVariable
            {
                get { return m_TargetVariable; }
                set { m_TargetVariable = value; TargetVariableSet = true; }
            }
            public string CompareToValue
            {
                get { return m_CompareToValue; }
                set { m_CompareToValue = value; CompareToValueSet = true; }
            }
            public ComparisonOperator ComparisonOperator
            {
                get { return m_ComparisonOperator; }
                set { m_ComparisonOperator = value; ComparisonOperatorSet = true; }
            }
            public TextMatchRule TextMatchRule
            {
                get { return m_TextMatchRule; }
                set { m_TextMatchRule = value; TextMatchRuleSet = true; }
            }
            public bool UseRegularExpression
            {
                get { return m_UseRegularExpression; }
                set { m_UseRegularExpression = value; UseRegularExpressionSet = true; }
            }
            public JobVariableType VariableType
            {
                get { return m_VariableType; }
                set { m_VariableType = value; VariableTypeSet = true; }
            }
		#endregion
        

		public VariableConditionDTO()
		{
		}
        /// <summary>
        /// CID is computed, kept out of both serializers, and always reports
        /// ClassID.VariableCondition.
        /// </summary>
        [System.Runtime.Serialization.IgnoreDataMember]
        [System.Xml.Serialization.XmlIgnore]
       public override ClassID CID
            {
            get
            {
                return ClassID.VariableCondition;
            }
        }
        		#region XmlSerializable
		/// <summary>
		/// Returns true when the current element belongs to this object or its bases; otherwise the
		/// result of CustomReadXml decides.
		/// </summary>
		override protected bool TryReadXml(DTOSerializationContext context, XmlReader reader)
		{
			// ConditionDTO and its bases claim their elements first; only unclaimed local names
			// reach this switch.
			if (base.TryReadXml(context, reader))
			{
				return true;
			}
			switch(reader.LocalName)
			{
				                case "TargetVariable":
                    // Values go straight into the fields, bypassing the setters, so each case
                    // raises its own flag.
                    m_TargetVariable = XmlUtil.ReadValue(reader, TargetVariable);
                    TargetVariableSet = true;
                    return true;
    				                case "CompareToValue":
                    m_CompareToValue = XmlUtil.ReadValue(reader, CompareToValue);
                    CompareToValueSet = true;
                    return true;
    				                case "ComparisonOperator":
                    m_ComparisonOperator = XmlUtil.ReadValue<ComparisonOperator>(reader, ComparisonOperator);
                    ComparisonOperatorSet = true;
                    return true;
    				                case "TextMatchRule":
                    m_TextMatchRule = XmlUtil.ReadValue<TextMatchRule>(reader, TextMatchRule);
                    TextMatchRuleSet = true;
                    return true;
    				                case "UseRegularExpression":
                    m_UseRegularExpression = XmlUtil.ReadValue(reader, UseRegularExpression);
                    UseRegularExpressionSet = true;
                    return true;
    				                case "VariableType":
                    m_VariableType = XmlUtil.ReadValue<JobVariableType>(reader, VariableType);
                    VariableTypeSet = true;
                    return true;
    				// Unknown names fall through to CustomReadXml, so extra elements need no
    				// change to this switch.
    				default:
					return CustomReadXml(context, reader);
			}
		}
		override public void WriteXml(DTOSerializationContext context, XmlWriter writer)
		{
			// If this object is already in context.WrittenObjects, only a ref attribute with its
			// UniqueID is written and the method returns.
			if(context.WrittenObjects.Contains(this))
			{
				writer.WriteAttributeString("ref", this.UniqueID.ToString());
				return;
			}
			base.WriteXml(context, writer);
			// A reference written by the base carries no members of this class.
			if(IsReference)
			{
				return;
			}
			// Each member is written only when flagged. For example, a condition with only
			// UseRegularExpression = false assigned still writes that false, while an unassigned
			// TargetVariable is left out entirely.
			if (TargetVariableSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "TargetVariable", TargetVariable);
			}
			if (CompareToValueSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "CompareToValue", CompareToValue);
			}
			if (ComparisonOperatorSet)
			{
				XmlUtil.WriteValue<ComparisonOperator>(writer, TargetDTOVersion, "ComparisonOperator", ComparisonOperator);
			}
			if (TextMatchRuleSet)
			{
				XmlUtil.WriteValue<TextMatchRule>(writer, TargetDTOVersion, "TextMatchRule", TextMatchRule);
			}
			if (UseRegularExpressionSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "UseRegularExpression", UseRegularExpression);
			}
			if (VariableTypeSet)
			{
				XmlUtil.WriteValue<JobVariableType>(writer, TargetDTOVersion, "VariableType", VariableType);
			}
			// CustomWriteXml follows the generated members.
			CustomWriteXml(context, writer);
		}
		#endregion
        
        
    }
}
