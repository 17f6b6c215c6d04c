using System;
using System.Runtime.Serialization;

namespace RenroTia.adTempus.Shared
{
    /// <summary>
    /// Identity of a stored object: the class it belongs to and its object ID. Two OIDs with the
    /// same class and object ID are equal.
    /// </summary>
    [DataContract]
    public sealed class OID : IEquatable<OID>
    {
        [DataMember(Name = "ClassID")]
        private ClassID m_ClassID;

        [DataMember(Name = "ObjectID")]
        private Guid m_ObjectID;

        /// <summary>
        /// Creates the OID of the object <paramref name="objectId"/> of class <paramref name="cid"/>.
        /// </summary>
        public OID(ClassID cid, Guid objectId)
        {
            m_ClassID = cid;
            m_ObjectID = objectId;
        }

        /// <summary>
        /// The class of the object.
        /// </summary>
        public ClassID ClassID
        {
            get { return m_ClassID; }
        }

        /// <summary>
        /// The object's own ID.
        /// </summary>
        public Guid ObjectID
        {
            get { return m_ObjectID; }
        }

        /// <summary>
        /// Class and object ID as one string, "ClassName:objectId"; <see cref="Parse"/> reads it back.
        /// </summary>
        public string ToLongString()
        {
            return m_ClassID + ":" + m_ObjectID.ToString("D");
        }

        /// <summary>
        /// Reads the form written by <see cref="ToLongString"/>.
        /// </summary>
        public static OID Parse(string text)
        {
            int colon = text.LastIndexOf(':');
            return new OID((ClassID)Enum.Parse(typeof(ClassID), text.Substring(0, colon)), new Guid(text.Substring(colon + 1)));
        }

        /// <summary>
        /// True if <paramref name="other"/> names the same class and object.
        /// </summary>
        public bool Equals(OID other)
        {
            return !ReferenceEquals(other, null) && other.m_ClassID == m_ClassID && other.m_ObjectID == m_ObjectID;
        }

        /// <summary>
        /// True if <paramref name="obj"/> is an OID naming the same class and object.
        /// </summary>
        public override bool Equals(object obj)
        {
            return Equals(obj as OID);
        }

        /// <summary>
        /// Hash of class and object ID.
        /// </summary>
        public override int GetHashCode()
        {
            return m_ObjectID.GetHashCode() ^ (int)m_ClassID;
        }

        /// <summary>
        /// Same as <see cref="ToLongString"/>.
        /// </summary>
        public override string ToString()
        {
            return ToLongString();
        }
    }

    /// <summary>
    /// OIDs of objects every installation has.
    /// </summary>
    public static class WellKnownOIDs
    {
        private static readonly OID s_DefaultFunctionLibrary = new OID(ClassID.ScriptLibrary, new Guid("3c0a6f55-8b0e-4f7a-9a44-2f1d5c6e7b01"));

        /// <summary>
        /// The script library that holds the default functions.
        /// </summary>
        public static OID DefaultFunctionLibrary
        {
            get { return s_DefaultFunctionLibrary; }
        }
    }
}
