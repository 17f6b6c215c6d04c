/*
 * Carries the settings of a job control response action as a data transfer object and serializes
 * them to and from XML. The pattern is the same as for job conditions: every property has a public
 * flag that its setter turns on, and WriteXml writes only flagged members. The order is an early
 * ref attribute for an object already written, then base output, a stop when the object is a
 * reference, the flagged values, the target job, the job variable collection, and CustomWriteXml.
 * TryReadXml falls back to the base class first and then to CustomReadXml. One difference is that
 * the JobVariables getter creates an empty collection on first read and sets its flag, which
 * changes what is written.
 */
using System;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;


using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
	{
	/// <summary>
	/// Extends the shared response action serialization with job control settings and one child
	/// collection of job variables.
	/// </summary>
	public class JobControlActionDTO : ResponseActionDTO, System.Xml.Serialization.IXmlSerializable
		{
		/// <summary>
		/// Only the base constructor runs, so all flags start false and JobVariables stays null
		/// until it is read or assigned.
		/// </summary>
		public JobControlActionDTO() : base()
			{
			// This is here so that if you add it then the declaration 
			// doesn't end in a semicolon and confuse the Visual Studio 
			// outlining/collapsing
			}
		#region Data Members and Properties
		// Data members are accessed by Properties.
		private JobControlActionType m_ControlType;
		public JobControlActionType ControlType
			{
			get { return this.m_ControlType; }
			set
				{
				this.m_ControlType = value;
				this.ControlTypeSet = true;
				}
			}
		public bool ControlTypeSet;
		
		private String m_Checkpoint;
		public String Checkpoint
			{
			get { return this.m_Checkpoint; }
			set
				{
				this.m_Checkpoint = value;
				this.CheckpointSet = true;
				}
			}
		public bool CheckpointSet;
		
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
		
		/// <summary>
		/// Here the target job identifier is nullable, unlike the one in JobConditionDTO, so null
		/// can be stored and written.
		/// </summary>
		private Guid? m_TargetJobOID;
		public Guid? TargetJobOID
			{
			get { return this.m_TargetJobOID; }
			set
				{
				this.m_TargetJobOID = value;
				this.TargetJobOIDSet = true;
				}
			}
		public bool TargetJobOIDSet;
		
		private Guid? m_TargetStepOID;
		public Guid? TargetStepOID
			{
			get { return this.m_TargetStepOID; }
			set
				{
				this.m_TargetStepOID = value;
				this.TargetStepOIDSet = true;
				}
			}
		public bool TargetStepOIDSet;
		
		/// <summary>
		/// RetryLimit is nullable, so a null limit can be stored and written as a value of its own,
		/// apart from the flag.
		/// </summary>
		private Int32? m_RetryLimit;
		public Int32? RetryLimit
			{
			get { return this.m_RetryLimit; }
			set
				{
				this.m_RetryLimit = value;
				this.RetryLimitSet = true;
				}
			}
		public bool RetryLimitSet;
		
		/// <summary>
		/// RestartDelay is a non-nullable Int32, so assigning zero still counts as supplied and
		/// gets written.
		/// </summary>
		private Int32 m_RestartDelay;
		public Int32 RestartDelay
			{
			get { return this.m_RestartDelay; }
			set
				{
				this.m_RestartDelay = value;
				this.RestartDelaySet = true;
				}
			}
		public bool RestartDelaySet;
		
		private JobControlActionOptions m_ActionOptions;
		public JobControlActionOptions ActionOptions
			{
			get { return this.m_ActionOptions; }
			set
				{
				this.m_ActionOptions = value;
				this.ActionOptionsSet = true;
				}
			}
		public bool ActionOptionsSet;
		
		private JobExecutionOptions m_ExecutionOptions;
		public JobExecutionOptions ExecutionOptions
			{
			get { return this.m_ExecutionOptions; }
			set
				{
				this.m_ExecutionOptions = value;
				this.ExecutionOptionsSet = true;
				}
			}
		public bool ExecutionOptionsSet;
		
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
		
		private JobDTO m_TargetJob;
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
		
		private DTOCollection<JobVariableDTO> m_JobVariables;
		/// <summary>
		/// The collection's flag can be raised by reading the property as well as by assigning it.
		/// </summary>
		public DTOCollection<JobVariableDTO> JobVariables
			{
			get
				{
				// The first read creates an empty collection and sets JobVariablesSet, so reading
				// this property before WriteXml causes an empty JobVariables element to be
				// written.
				if (this.m_JobVariables == null)
					{
					this.m_JobVariables = new DTOCollection<JobVariableDTO>();
					this.JobVariablesSet = true;
					}
				return this.m_JobVariables;
				}
			set
				{
				// Assigning null raises the flag and leaves the field null, so the next read
				// replaces it with a new empty collection.
				this.m_JobVariables = value;
				this.JobVariablesSet = true;
				}
			}
		public bool JobVariablesSet;
		
		#endregion // Data Members and Properties

		#region Serialization
		public override string ClassKeyName { get { return "JobControlAction"; } }

		[System.Xml.Serialization.XmlIgnore]
		[System.Runtime.Serialization.IgnoreDataMember]
		public override ClassID CID { get { return ClassID.JobControlAction; } }


		public override void WriteXml(DTOSerializationContext context, System.Xml.XmlWriter writer)
			{
			// A repeat visit within the same context yields only a ref attribute with UniqueID,
			// and the method returns before base.WriteXml.
			if (context.WrittenObjects.Contains(this))
				{
				writer.WriteAttributeString("ref", this.UniqueID.ToString());
				return;
				}
			base.WriteXml(context, writer);

			// A reference object stops after the base class output, so none of the settings below
			// are written.
			if (IsReference)
				{
				return;
				}

			// Each setting is written only when its flag is set, in declaration order, with
			// TargetDTOVersion passed to XmlUtil.
			if (this.ControlTypeSet)
				{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ControlType", this.ControlType);
				}
			if (this.CheckpointSet)
				{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "Checkpoint", this.Checkpoint);
				}
			if (this.TargetComputerSet)
				{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "TargetComputer", this.TargetComputer);
				}
			if (this.TargetJobOIDSet)
				{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "TargetJobOID", this.TargetJobOID);
				}
			if (this.TargetStepOIDSet)
				{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "TargetStepOID", this.TargetStepOID);
				}
			if (this.RetryLimitSet)
				{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "RetryLimit", this.RetryLimit);
				}
			if (this.RestartDelaySet)
				{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "RestartDelay", this.RestartDelay);
				}
			if (this.ActionOptionsSet)
				{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ActionOptions", this.ActionOptions);
				}
			if (this.ExecutionOptionsSet)
				{
				XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ExecutionOptions", this.ExecutionOptions);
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
			// The single target job uses WriteRelatedDTO, and the variable collection after it
			// uses WriteRelatedCollection, both with the shared context.
			if (this.TargetJobSet)
				{
				base.WriteRelatedDTO(context, writer, "TargetJob", this.TargetJob);
				}
			if (this.JobVariablesSet)
				{
				// This writes the JobVariables property, so if the field were null the getter
				// would create an empty collection at this point, but the flag being set already
				// means it was read or assigned.
				base.WriteRelatedCollection(context, writer, "JobVariables", this.JobVariables);
				}
		
			// CustomWriteXml runs after all generated elements.
			CustomWriteXml(context, writer);
			}
		
		
		
		/// <summary>
		/// Returns true when the element was consumed at any level, first by the base class, then
		/// by a case here, then by CustomReadXml.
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
				case "ControlType":
					// Backing fields are assigned directly with their flags set by hand, and each
					// call passes the current property value to ReadValue.
					this.m_ControlType = XmlUtil.ReadValue<JobControlActionType>(reader, ControlType);
					this.ControlTypeSet = true;
					return true;
				case "Checkpoint":
					this.m_Checkpoint = XmlUtil.ReadValue(reader, Checkpoint);
					this.CheckpointSet = true;
					return true;
				case "TargetComputer":
					this.m_TargetComputer = XmlUtil.ReadValue(reader, TargetComputer);
					this.TargetComputerSet = true;
					return true;
				case "TargetJobOID":
					this.m_TargetJobOID = XmlUtil.ReadValue(reader, TargetJobOID);
					this.TargetJobOIDSet = true;
					return true;
				case "TargetStepOID":
					this.m_TargetStepOID = XmlUtil.ReadValue(reader, TargetStepOID);
					this.TargetStepOIDSet = true;
					return true;
				case "RetryLimit":
					this.m_RetryLimit = XmlUtil.ReadValue(reader, RetryLimit);
					this.RetryLimitSet = true;
					return true;
				case "RestartDelay":
					// RestartDelay is read through the non-nullable overload, since the property
					// is Int32.
					this.m_RestartDelay = XmlUtil.ReadValue(reader, RestartDelay);
					this.RestartDelaySet = true;
					return true;
				case "ActionOptions":
					this.m_ActionOptions = XmlUtil.ReadValue<JobControlActionOptions>(reader, ActionOptions);
					this.ActionOptionsSet = true;
					return true;
				case "ExecutionOptions":
					this.m_ExecutionOptions = XmlUtil.ReadValue<JobExecutionOptions>(reader, ExecutionOptions);
					this.ExecutionOptionsSet = true;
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
				// Related DTO (reference)
				case "TargetJob":
					base.ReadRelatedDTO<JobDTO>(context, reader, "TargetJob", out this.m_TargetJob, out this.TargetJobSet);
					return true;
				// Related DTO (non-reference or reference, either case)
				case "JobVariables":
					// The collection helper writes into the backing field and its flag through out
					// parameters, bypassing the lazy getter.
					base.ReadRelatedCollection<JobVariableDTO>(context, reader, "JobVariables", out this.m_JobVariables, out this.JobVariablesSet);
					return true;
				default:
					// Element names not matched here go to CustomReadXml, whose result is
					// returned.
					return CustomReadXml(context, reader);
				}
			}

		#endregion // Serialization
		}
	}
