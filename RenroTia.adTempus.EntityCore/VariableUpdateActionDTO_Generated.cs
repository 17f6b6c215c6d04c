/*
 * Carries a variable update action's values and an optional related TargetObject between objects
 * and XML. Setters and matched elements in TryReadXml raise public Set flags. WriteXml first
 * writes the ResponseActionDTO chain's content and then only the flagged members. It returns early
 * for objects already written or marked as references.
 */
using System.Xml;
using RenroTia.adTempus.Shared;


namespace RenroTia.adTempus.EntityCore
{
    public partial class VariableUpdateActionDTO: ResponseActionDTO, System.Xml.Serialization.IXmlSerializable
    {
    
    /// <summary>
    /// Each Set flag records assignment apart from the value, so a zero IncrementBy that was
    /// assigned is still written while an unassigned one is not.
    /// </summary>
    private string m_TargetVariable;
			public bool TargetVariableSet;
		private string m_NewValue;
			public bool NewValueSet;
		private int m_IncrementBy;
			public bool IncrementBySet;
		/// <summary>
		/// Unlike the nullable interval types in the time criterion, IncrementType is a plain
		/// DayTimeInterval and so holds a value even when unset.
		/// </summary>
		private DayTimeInterval m_IncrementType;
			public bool IncrementTypeSet;
		private VariableUpdateType m_UpdateType;
			public bool UpdateTypeSet;
		private VariableUpdateScope m_UpdateScope;
			public bool UpdateScopeSet;
		#region Getters And Setters
            public string TargetVariable
            {
                get { return m_TargetVariable; }
                set { m_TargetVariable = value; TargetVariableSet = true; }
            }
            public string NewValue
            {
                get { return m_NewValue; }
                set { m_NewValue = value; NewValueSet = true; }
            }
            public int IncrementBy
            {
                get { return m_IncrementBy; }
                set { m_IncrementBy = value; IncrementBySet = true; }
            }
            public DayTimeInterval IncrementType
            {
                get { return m_IncrementType; }
                set { m_IncrementType = value; IncrementTypeSet = true; }
            }
            public VariableUpdateType UpdateType
            {
                get { return m_UpdateType; }
                set { m_UpdateType = value; UpdateTypeSet = true; }
            }
            public VariableUpdateScope UpdateScope
            {
                get { return m_UpdateScope; }
                set { m_UpdateScope = value; UpdateScopeSet = true; }
            }
		#endregion
        
        /// <summary>
        /// TargetObject is typed as the base ADTObjectDTO, so any DTO kind can be stored here.
        /// </summary>
        private ADTObjectDTO m_TargetObject;
        public bool TargetObjectSet;

		public VariableUpdateActionDTO()
		{
		}
        /// <summary>
        /// CID is computed, hidden from both serializers, and always reports
        /// ClassID.VariableUpdateAction.
        /// </summary>
        [System.Runtime.Serialization.IgnoreDataMember]
        [System.Xml.Serialization.XmlIgnore]
       public override ClassID CID
            {
            get
            {
                return ClassID.VariableUpdateAction;
            }
        }
        		#region XmlSerializable
		override protected bool TryReadXml(DTOSerializationContext context, XmlReader reader)
		{
			// ResponseActionDTO and its bases get the first chance to consume the element.
			if (base.TryReadXml(context, reader))
			{
				return true;
			}
			switch(reader.LocalName)
			{
				                case "TargetVariable":
                    // Direct field assignment bypasses the setters, so each case raises its flag
                    // itself.
                    m_TargetVariable = XmlUtil.ReadValue(reader, TargetVariable);
                    TargetVariableSet = true;
                    return true;
    				                case "NewValue":
                    m_NewValue = XmlUtil.ReadValue(reader, NewValue);
                    NewValueSet = true;
                    return true;
    				                case "IncrementBy":
                    m_IncrementBy = XmlUtil.ReadValue(reader, IncrementBy);
                    IncrementBySet = true;
                    return true;
    				                case "IncrementType":
                    m_IncrementType = XmlUtil.ReadValue<DayTimeInterval>(reader, IncrementType);
                    IncrementTypeSet = true;
                    return true;
    				                case "UpdateType":
                    m_UpdateType = XmlUtil.ReadValue<VariableUpdateType>(reader, UpdateType);
                    UpdateTypeSet = true;
                    return true;
    				                case "UpdateScope":
                    m_UpdateScope = XmlUtil.ReadValue<VariableUpdateScope>(reader, UpdateScope);
                    UpdateScopeSet = true;
                    return true;
    				                case "TargetObject":
                    // The element is read as ADTObjectDTO; ReadRelatedDTO fills both
                    // m_TargetObject and TargetObjectSet through out parameters.
                    this.ReadRelatedDTO<ADTObjectDTO>(context, reader, "TargetObject", out m_TargetObject, out TargetObjectSet);
                    return true;
    				default:
					// A false from CustomReadXml means the element was not consumed by this class.
					return CustomReadXml(context, reader);
			}
		}
		override public void WriteXml(DTOSerializationContext context, XmlWriter writer)
		{
			// Already-written objects are emitted only as a ref attribute holding their UniqueID.
			if(context.WrittenObjects.Contains(this))
			{
				writer.WriteAttributeString("ref", this.UniqueID.ToString());
				return;
			}
			base.WriteXml(context, writer);
			// When IsReference is true after the base write, none of this class's members follow.
			if(IsReference)
			{
				return;
			}
			// Members are written in this fixed order, each only when its flag is set.
			if (TargetVariableSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "TargetVariable", TargetVariable);
			}
			if (NewValueSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "NewValue", NewValue);
			}
			if (IncrementBySet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "IncrementBy", IncrementBy);
			}
			if (IncrementTypeSet)
			{
				XmlUtil.WriteValue<DayTimeInterval>(writer, TargetDTOVersion, "IncrementType", IncrementType);
			}
			if (UpdateTypeSet)
			{
				XmlUtil.WriteValue<VariableUpdateType>(writer, TargetDTOVersion, "UpdateType", UpdateType);
			}
			if (UpdateScopeSet)
			{
				XmlUtil.WriteValue<VariableUpdateScope>(writer, TargetDTOVersion, "UpdateScope", UpdateScope);
			}
			// The related object is written with the shared context, after all scalar members.
			if (TargetObjectSet)
			{
                WriteRelatedDTO(context, writer, "TargetObject", this.TargetObject);
			}
			// CustomWriteXml runs last.
			CustomWriteXml(context, writer);
		}
		#endregion
        
        
    }
}
