/*
 * Holds the settings of a job condition as a data transfer object and moves them to and from XML.
 * Each property has a public companion flag that its setter turns on, and only flagged members are
 * written. WriteXml first checks the context for an object already written, then lets the base
 * class write its part, then writes this class's flagged values, then its related objects, and
 * finally calls CustomWriteXml. TryReadXml gives the base class the first chance at each element
 * and otherwise matches the element's local name. A matched element fills the backing field and
 * raises its flag, so a read-then-write round trip keeps the same set of members.
 */
using System;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;


using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
	{
	/// <summary>
	/// Inherits the shared condition serialization and adds job-specific members, each written
	/// under an element named after its property.
	/// </summary>
	public class JobConditionDTO : ConditionDTO, System.Xml.Serialization.IXmlSerializable
		{
		/// <summary>
		/// The constructor only runs the base constructor, so every flag starts false and a new
		/// object writes none of this class's members until a property is assigned.
		/// </summary>
		public JobConditionDTO() : base()
			{
			// This is here so that if you add it then the declaration 
			// doesn't end in a semicolon and confuse the Visual Studio 
			// outlining/collapsing
			}
		#region Data Members and Properties
		// Data members are accessed by Properties.
		private JobConditionType m_ConditionType;
		/// <summary>
		/// Assigning any value, including the type's default, marks the member as supplied, so
		/// WriteXml will emit it.
		/// </summary>
		public JobConditionType ConditionType
			{
			get { return this.m_ConditionType; }
			set
				{
				this.m_ConditionType = value;
				this.ConditionTypeSet = true;
				}
			}
		/// <summary>
		/// The flag is a public field, so a caller can clear it to leave the member out of the XML
		/// without changing the stored value.
		/// </summary>
		public bool ConditionTypeSet;
		
		private JobConditionInstance m_TargetInstance;
		public JobConditionInstance TargetInstance
			{
			get { return this.m_TargetInstance; }
			set
				{
				this.m_TargetInstance = value;
				this.TargetInstanceSet = true;
				}
			}
		public bool TargetInstanceSet;
		
		private String m_TargetComputer;
		public String TargetComputer
			{
			get { return this.m_TargetComputer; }
			set
				{
				this.m_TargetComputer = value;
				this.TargetComputerSet = true;
				}
			}
		public bool TargetComputerSet;
		
		private System.Guid m_TargetJobOID;
		/// <summary>
		/// This identifier is a non-nullable Guid, so the absence of a value can only be seen
		/// through TargetJobOIDSet.
		/// </summary>
		public System.Guid TargetJobOID
			{
			get { return this.m_TargetJobOID; }
			set
				{
				this.m_TargetJobOID = value;
				this.TargetJobOIDSet = true;
				}
			}
		public bool TargetJobOIDSet;
		
		private JobConditionOptions m_Options;
		public JobConditionOptions Options
			{
			get { return this.m_Options; }
			set
				{
				this.m_Options = value;
				this.OptionsSet = true;
				}
			}
		public bool OptionsSet;
		
		private String m_TargetJobName;
		public String TargetJobName
			{
			get { return this.m_TargetJobName; }
			set
				{
				this.m_TargetJobName = value;
				this.TargetJobNameSet = true;
				}
			}
		public bool TargetJobNameSet;
		
		private System.Guid? m_AuthorizingLoginOID;
		/// <summary>
		/// Setting this to null still raises the flag, so WriteXml passes a null value to
		/// XmlUtil.WriteValue instead of skipping the element.
		/// </summary>
		public System.Guid? AuthorizingLoginOID
			{
			get { return this.m_AuthorizingLoginOID; }
			set
				{
				this.m_AuthorizingLoginOID = value;
				this.AuthorizingLoginOIDSet = true;
				}
			}
		public bool AuthorizingLoginOIDSet;
		
		private String m_AuthorizationToken;
		public String AuthorizationToken
			{
			get { return this.m_AuthorizationToken; }
			set
				{
				this.m_AuthorizationToken = value;
				this.AuthorizationTokenSet = true;
				}
			}
		public bool AuthorizationTokenSet;
		
		private System.Guid? m_TargetServerID;
		public System.Guid? TargetServerID
			{
			get { return this.m_TargetServerID; }
			set
				{
				this.m_TargetServerID = value;
				this.TargetServerIDSet = true;
				}
			}
		public bool TargetServerIDSet;
		
		private AgentMatchRule m_AgentMatchRule;
		public AgentMatchRule AgentMatchRule
			{
			get { return this.m_AgentMatchRule; }
			set
				{
				this.m_AgentMatchRule = value;
				this.AgentMatchRuleSet = true;
				}
			}
		public bool AgentMatchRuleSet;
		
		private string m_TargetVariable;
		public string TargetVariable
			{
			get { return this.m_TargetVariable; }
			set
				{
				this.m_TargetVariable = value;
				this.TargetVariableSet = true;
				}
			}
		public bool TargetVariableSet;
		
		private JobDTO m_TargetJob;
		/// <summary>
		/// The target job is a whole related object, so WriteXml hands it to WriteRelatedDTO
		/// instead of writing a simple value.
		/// </summary>
		public JobDTO TargetJob
			{
			get { return this.m_TargetJob; }
			set
				{
				this.m_TargetJob = value;
				this.TargetJobSet = true;
				}
			}
		public bool TargetJobSet;
		
		private RemoteAgentDTO m_RemoteAgent;
		public RemoteAgentDTO RemoteAgent
			{
			get { return this.m_RemoteAgent; }
			set
				{
				this.m_RemoteAgent = value;
				this.RemoteAgentSet = true;
				}
			}
		public bool RemoteAgentSet;
		
		#endregion // Data Members and Properties

		#region Serialization
		/// <summary>
		/// The key name is a fixed string for this class, distinct from the element names of its
		/// members.
		/// </summary>
		public override string ClassKeyName { get { return "JobCondition"; } }

		/// <summary>
		/// The class identifier is computed from the type, and these attributes keep XmlSerializer
		/// and data-contract serialization from treating it as data.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore]
		[System.Runtime.Serialization.IgnoreDataMember]
		public override ClassID CID { get { return ClassID.JobCondition; } }


		public override void WriteXml(DTOSerializationContext context, System.Xml.XmlWriter writer)
			{
			// Checking the written set before base.WriteXml makes a repeat visit emit only a ref
			// attribute carrying UniqueID, and no child elements.
			if (context.WrittenObjects.Contains(this))
				{
				writer.WriteAttributeString("ref", this.UniqueID.ToString());
				return;
				}
			base.WriteXml(context, writer);

			// When the object is only a reference, the base class output is the whole of it and
			// none of this class's members follow.
			if (IsReference)
				{
				return;
				}

			// Each member is written only if its flag is set, in declaration order, with
			// TargetDTOVersion passed along to XmlUtil.
			if (this.ConditionTypeSet)
				{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ConditionType", this.ConditionType);
				}
			if (this.TargetInstanceSet)
				{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "TargetInstance", this.TargetInstance);
				}
			if (this.TargetComputerSet)
				{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "TargetComputer", this.TargetComputer);
				}
			if (this.TargetJobOIDSet)
				{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "TargetJobOID", this.TargetJobOID);
				}
			if (this.OptionsSet)
				{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "Options", this.Options);
				}
			if (this.TargetJobNameSet)
				{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "TargetJobName", this.TargetJobName);
				}
			if (this.AuthorizingLoginOIDSet)
				{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "AuthorizingLoginOID", this.AuthorizingLoginOID);
				}
			if (this.AuthorizationTokenSet)
				{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "AuthorizationToken", this.AuthorizationToken);
				}
			if (this.TargetServerIDSet)
				{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "TargetServerID", this.TargetServerID);
				}
			if (this.AgentMatchRuleSet)
				{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "AgentMatchRule", this.AgentMatchRule);
				}
			if (this.TargetVariableSet)
				{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "TargetVariable", this.TargetVariable);
				}
			// Related objects come after all simple values and go through the base helper, which
			// receives the shared context.
			if (this.TargetJobSet)
				{
				base.WriteRelatedDTO(context, writer, "TargetJob", this.TargetJob);
				}
			if (this.RemoteAgentSet)
				{
				base.WriteRelatedDTO(context, writer, "RemoteAgent", this.RemoteAgent);
				}
		
			// CustomWriteXml runs last, so anything it writes follows every generated element.
			CustomWriteXml(context, writer);
			}
		
		
		
		/// <summary>
		/// Returns true when the current element was consumed by the base class, by a case below,
		/// or by CustomReadXml, and returns false otherwise.
		/// </summary>
		protected override bool TryReadXml(DTOSerializationContext context, System.Xml.XmlReader reader)
			{
			// exit if base class consumed this element
			if (base.TryReadXml(context, reader))
				{
				return true;
				}

			switch (reader.LocalName)
				{
				case "ConditionType":
					// The backing field is assigned directly and the flag is set by hand, and the
					// current property value is passed to ReadValue as its second argument.
					this.m_ConditionType = XmlUtil.ReadValue<JobConditionType>(reader, ConditionType);
					this.ConditionTypeSet = true;
					return true;
				case "TargetInstance":
					this.m_TargetInstance = XmlUtil.ReadValue<JobConditionInstance>(reader, TargetInstance);
					this.TargetInstanceSet = true;
					return true;
				case "TargetComputer":
					this.m_TargetComputer = XmlUtil.ReadValue(reader, TargetComputer);
					this.TargetComputerSet = true;
					return true;
				case "TargetJobOID":
					this.m_TargetJobOID = XmlUtil.ReadValue(reader, TargetJobOID);
					this.TargetJobOIDSet = true;
					return true;
				case "Options":
					this.m_Options = XmlUtil.ReadValue<JobConditionOptions>(reader, Options);
					this.OptionsSet = true;
					return true;
				case "TargetJobName":
					this.m_TargetJobName = XmlUtil.ReadValue(reader, TargetJobName);
					this.TargetJobNameSet = true;
					return true;
				case "AuthorizingLoginOID":
					this.m_AuthorizingLoginOID = XmlUtil.ReadValue(reader, AuthorizingLoginOID);
					this.AuthorizingLoginOIDSet = true;
					return true;
				case "AuthorizationToken":
					this.m_AuthorizationToken = XmlUtil.ReadValue(reader, AuthorizationToken);
					this.AuthorizationTokenSet = true;
					return true;
				case "TargetServerID":
					this.m_TargetServerID = XmlUtil.ReadValue(reader, TargetServerID);
					this.TargetServerIDSet = true;
					return true;
				case "AgentMatchRule":
					this.m_AgentMatchRule = XmlUtil.ReadValue<AgentMatchRule>(reader, AgentMatchRule);
					this.AgentMatchRuleSet = true;
					return true;
				case "TargetVariable":
					this.m_TargetVariable = XmlUtil.ReadValue(reader, TargetVariable);
					this.TargetVariableSet = true;
					return true;
				// Related DTO (reference)
				case "TargetJob":
					// The helper fills both the backing field and its flag through out parameters,
					// so no flag is set on the next line.
					base.ReadRelatedDTO<JobDTO>(context, reader, "TargetJob", out this.m_TargetJob, out this.TargetJobSet);
					return true;
				// Related DTO (reference)
				case "RemoteAgent":
					base.ReadRelatedDTO<RemoteAgentDTO>(context, reader, "RemoteAgent", out this.m_RemoteAgent, out this.RemoteAgentSet);
					return true;
				default:
					// Any element name not matched here goes to CustomReadXml, whose result
					// becomes this method's result.
					return CustomReadXml(context, reader);
				}
			}

		#endregion // Serialization
		}
	}
