using System.Collections.Generic;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.Client.Interfaces
{
    /// <summary>
    /// A job and the links by which other objects refer to it.
    /// </summary>
    public class JobLinkInfo
    {
        internal JobLinkInfo(Job job, List<ObjectLinkInfo> referencingObjects)
        {
            Job = job;
            ReferencingObjects = referencingObjects;
        }

        /// <summary>
        /// The job.
        /// </summary>
        public Job Job { get; private set; }

        /// <summary>
        /// The links whose second object is the job.
        /// </summary>
        public IEnumerable<ObjectLinkInfo> ReferencingObjects { get; private set; }
    }

    /// <summary>
    /// A link from one object (A) to another, with the first object fetched.
    /// </summary>
    public class ObjectLinkInfo
    {
        internal ObjectLinkInfo(Transport.ObjectLinkInfo link, ADTObject objectA)
        {
            LinkType = link.LinkType;
            LinkDescription = link.LinkDescription;
            ObjectA = objectA;
        }

        /// <summary>
        /// How A refers to the other object.
        /// </summary>
        public ObjectLinkType LinkType { get; private set; }

        /// <summary>
        /// The server's description of the link.
        /// </summary>
        public string LinkDescription { get; private set; }

        /// <summary>
        /// The referring object.
        /// </summary>
        public ADTObject ObjectA { get; private set; }
    }
}
