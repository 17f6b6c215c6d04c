/*
 * Request to change a queued instance's priority or queue order. The constructor fixes both OIDs
 * through private setters, and either override may be left null independently.
 */
using System;
using System.Runtime.Serialization;

namespace RenroTia.adTempus.Transport
{
	[DataContract]
	public class QueueOrderUpdate
	{
		public QueueOrderUpdate(Guid queueOID, Guid instanceOID)
		{
			this.QueueOID = queueOID;
			this.InstanceOID = instanceOID;
		}

		[DataMember]
		public Guid QueueOID { get; private set; }

		[DataMember]
		public Guid InstanceOID { get; private set; }

		[DataMember]
		public int? PriorityOverride { get; set; }

		[DataMember]
		public int? QueueOrderOverride { get; set; }
	}
}
