/*
 * Result of submitting a job execution task: job and server names, messages, and the instances it
 * created. InstanceInformation records each instance's GUID, number and computer.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.Transport
{
	[DataContract]
	public class JobExecutionTaskExecutionResult
	{
		[DataMember]
		public JobExecutionTaskSubmissionResult Result;

		[DataMember]
		public string JobName;

		[DataMember]
		public string ServerName;

		/// <summary>
		/// Location and RemoteServerID have no DataMember, so under the DataContract they are not
		/// serialized and exist only in the process that set them.
		/// </summary>
		public JobExecutionTaskExecutionLocation Location;

		public Guid? RemoteServerID;

		[DataMember]
		public readonly List<Message> Messages = new List<Message>();

		[DataMember]
		public readonly List<InstanceInformation> CreatedInstances = new List<InstanceInformation>();
	}

	[DataContract]
	public class InstanceInformation
	{
		/// <summary>
		/// Leaves every field at its default value.
		/// </summary>
		public InstanceInformation() {}

		public InstanceInformation(Guid oid, int id, string computerName)
		{
			this.InstanceOID = oid;
			this.InstanceNumber = id;
			this.ComputerName = computerName;
		}

		[DataMember]
		public Guid InstanceOID;

		[DataMember]
		public int InstanceNumber;

		[DataMember]
		public string ComputerName;
	}
}
