/*
 * Defines an index-based view of a counted set of entity cores.
 */
using System;
using RenroTia.adTempus.Internal;
using RenroTia.adTempus.Resources;

namespace RenroTia.adTempus.EntityCore
{
    public interface IEntityCoreCollection
    {
        Int32 Count { get; }

        IADEntityCore GetEntity(Int32 index);
    }
}
