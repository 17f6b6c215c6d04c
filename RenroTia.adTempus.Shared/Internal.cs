using System.Collections.Generic;

namespace RenroTia.adTempus.Internal
{
    /// <summary>
    /// An object holding lists of granted and denied permission values.
    /// </summary>
    public interface IRightsHolder
    {
        /// <summary>
        /// A fresh, changeable list of the granted permissions.
        /// </summary>
        IList<int> GetGrantedRights();

        /// <summary>
        /// A fresh, changeable list of the denied permissions.
        /// </summary>
        IList<int> GetDeniedRights();

        /// <summary>
        /// Replaces the granted permissions.
        /// </summary>
        void SetGrantedRights(IList<int> rights);

        /// <summary>
        /// Replaces the denied permissions.
        /// </summary>
        void SetDeniedRights(IList<int> rights);
    }

    /// <summary>
    /// An entity held by an entity collection.
    /// </summary>
    public interface IADEntityCore
    {
    }
}
