using System.Collections.Generic;
using System.Linq;
using RenroTia.adTempus.Client.Collections;
using RenroTia.adTempus.EntityCore;

namespace RenroTia.adTempus.Client
{
    /// <summary>
    /// A login or role that permissions are granted to or denied.
    /// </summary>
    public class SecurityEntity : ADTObject
    {
        private AccessControlEntryCollection permissions;

        internal SecurityEntity(DataContext dataContext, SecurityEntityDTO dto)
            : base(dataContext, dto)
        {
        }

        /// <summary>
        /// The login's or role's name.
        /// </summary>
        public override string Name
        {
            get { return ((SecurityEntityDTO) DTO).Name; }
        }

        /// <summary>
        /// The roles the entity is a member of.
        /// </summary>
        public List<SecurityEntity> Roles
        {
            get { return ((SecurityEntityDTO) DTO).Roles.Select(dto => new SecurityEntity(DataContext, dto)).ToList(); }
        }

        /// <summary>
        /// The access control entries that name this entity, fetched from the server on first use.
        /// </summary>
        public AccessControlEntryCollection GetPermissions()
        {
            if (permissions == null)
                permissions = DataContext.Scheduler.FetchSecurityEntityAces(OID);
            return permissions;
        }
    }

    /// <summary>
    /// The permissions one security entity is granted and denied on one object.
    /// </summary>
    public class AccessControlEntry : ADTObject
    {
        internal AccessControlEntry(DataContext dataContext, AccessControlEntryDTO dto)
            : base(dataContext, dto)
        {
        }

        private AccessControlEntryDTO EntryDTO
        {
            get { return (AccessControlEntryDTO) DTO; }
        }

        /// <summary>
        /// The granted permissions, as the server lists them.
        /// </summary>
        public string GrantedPermissionList
        {
            get { return EntryDTO.GrantedRightsString; }
        }

        /// <summary>
        /// The denied permissions, as the server lists them.
        /// </summary>
        public string DeniedPermissionList
        {
            get { return EntryDTO.DeniedRightsString; }
        }

        /// <summary>
        /// The object the permissions apply to.
        /// </summary>
        public ADTObject SecuredObject
        {
            get { return Wrap(DataContext, EntryDTO.SecuredObject); }
        }
    }
}
