/*
 * Holds two collections, both empty at construction: a set of DTOBase objects written and a
 * Guid-keyed map of DTOBase objects read.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace RenroTia.adTempus.EntityCore
{
    public class DTOSerializationContext
    {
        public HashSet<DTOBase> WrittenObjects { get; protected set; }
        public Dictionary<Guid, DTOBase> ReadObjects { get; protected set; }

        public DTOSerializationContext()
        {
            WrittenObjects = new HashSet<DTOBase>();
            ReadObjects = new Dictionary<Guid, DTOBase>();
        }
    }
}
