/*
 * Declares flag enums for the field-level and object-level state of data transfer objects, and a
 * list interface that can renumber its contents and return an item as a DTOBase.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using RenroTia.adTempus.Internal;

namespace RenroTia.adTempus.EntityCore
{
    [Flags]
    public enum DTOFieldState
    {
        Clean = 0,
        Dirty = 1
    }

    [Flags]
    public enum DTOState
    {
        Uninitialized = 0,
        Stub = 1,
        New = 2,
        Fetched = 4,
        Modified = 8,
        ReferenceOnly = 16
    }

    public interface IDTOList : IList
    {
        void RenumberContents();

        DTOBase ItemAt(Int32 index);
    }
}
