/*
 * Serializable options for starting a job run: a checkpoint, an integer option value, a starting
 * step, comments, a request ID, custom properties, variables, the steps to run and the target
 * agents.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using JetBrains.Annotations;
using RenroTia.adTempus.Shared;
using RenroTia.adTempus.EntityCore;

namespace RenroTia.adTempus.Transport
{
	[Serializable]
	[DataContract]
	public sealed class JobExecutionOptions
	{
		[DataMember]
		[CanBeNull]
		public string Checkpoint;

		[DataMember]
		public int Options;

		[DataMember]
		[CanBeNull]
		public OID StartingStep;

		[DataMember]
		public UInt32? LogonSessionID;

		[DataMember]
		[CanBeNull]
		public string Comments;

		[DataMember]
		public Guid ExecutionRequestID;

		[DataMember]
		public string SerializedCustomProperties;

		/// <summary>
		/// The three collections are readonly and created where they are declared, so callers fill
		/// them in place rather than replacing them.
		/// </summary>
		[DataMember]
		[NotNull]
		public readonly DTOCollection<JobVariableDTO> JobVariables = new DTOCollection<JobVariableDTO>();

		[DataMember]
		[NotNull]
		public readonly List<OID> StepsToExecute = new List<OID>();

		/// <summary>
		/// Runs default to automatic interaction unless a caller changes this field.
		/// </summary>
		[DataMember]
		public UserInteractionMode UserInteractionMode = UserInteractionMode.Automatic;

		[DataMember]
		[NotNull]
		public readonly List<OID> TargetAgents = new List<OID>();
	}
}
