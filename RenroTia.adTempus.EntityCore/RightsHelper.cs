/*
 * Edits the granted and denied permission lists of an IRightsHolder, using integer permission
 * codes. A static table maps each permission to the permissions that granting it also grants, and
 * the static constructor inverts that table so that denying a permission also denies every
 * permission that implies it. Each public editing method reads both lists from the target, applies
 * codes one at a time through the private list helpers, then writes both lists back, so a later
 * grant clears an earlier deny of the same code and the reverse. The class also tests whether an
 * inheritance setting reaches a given depth, and converts rights lists to and from comma-separated
 * text.
 */
using System.Collections.Generic;
using System.Linq;
using System.Text;
using RenroTia.adTempus.Internal;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
    internal static class RightsHelper
    {
        /// <summary>
        /// Special code: granting or denying it clears both lists and leaves it as the only entry
        /// in the affected list.
        /// </summary>
        public const int AllRights = 1048576;

        /// <summary>
        /// Maps a granted code to the codes that granting it also grants; expansion is one level
        /// deep, so granting 32 adds 2, 1, 16, 131072 and 512 but does not follow those codes' own
        /// entries.
        /// </summary>
        private static readonly Dictionary<int, int[]> ImpliedPermissions = new Dictionary<int, int[]>();
        /// <summary>
        /// Inverse of ImpliedPermissions, built in the static constructor: maps a code to every key
        /// whose implied list contains it, e.g. 2 maps to 32 and 65536, and 1 maps to all seven
        /// keys.
        /// </summary>
        private static readonly Dictionary<int, List<int>> ImpliedDenies;

        static RightsHelper()
        {
            ImpliedPermissions.Add(2, new[] { 1 });
            ImpliedPermissions.Add(32, new[] { 2, 1, 16, 131072, 512 });
            ImpliedPermissions.Add(8, new[] { 1 });
            ImpliedPermissions.Add(16, new[] { 1 });
            ImpliedPermissions.Add(65536, new[] { 1, 2 });
            ImpliedPermissions.Add(131072, new[] { 1 });
            ImpliedPermissions.Add(512, new[] { 1 });

            // Also develop a dictionary of implied denies
            ImpliedDenies = new Dictionary<int, List<int>>();
            // Each (key, implied code) pair is stored as (implied code, key); the Contains check
            // keeps a key from being listed twice under the same code.
            foreach (var kvp in ImpliedPermissions)
            {
                foreach (var key in kvp.Value)
                {
                    List<int> impliedValues;

                    if (ImpliedDenies.TryGetValue(key, out impliedValues))
                    {
                        if (impliedValues.Contains(kvp.Key))
                            continue;
                        impliedValues.Add(kvp.Key);
                    }
                    else
                    {
                        impliedValues = new List<int>();
                        impliedValues.Add(kvp.Key);
                        ImpliedDenies.Add(key, impliedValues);
                    }
                }
            }
        }

        /// <summary>
        /// Decides whether an entry with these inheritance options applies at a given depth, where
        /// 0 is the object itself. Level 0 passes unless InheritOnly is set; deeper levels fail for
        /// exactly NoInheritance, fail beyond level 1 with SkipOneLevel, and otherwise pass only
        /// when SubcontainersOnly meets a container or ChildrenOnly meets a non-container. Example:
        /// ChildrenOnly with SkipOneLevel for a non-container returns true at level 1 and false at
        /// level 2.
        /// </summary>
        public static bool AppliesToLevel(SecurityInheritanceOptions InheritanceOptions, int inheritanceLevel, bool isContainer)
        {
            // For top level always return true (even if NoInheritance is true)
            if (inheritanceLevel == 0)
            {
                if (InheritanceOptions.HasFlag(SecurityInheritanceOptions.InheritOnly))
                    return false;
                return true;
            }

            // Compared with ==, so this rejects only the exact value NoInheritance.
            if (InheritanceOptions == SecurityInheritanceOptions.NoInheritance)
                return false;

            if (InheritanceOptions.HasFlag(SecurityInheritanceOptions.SkipOneLevel) && inheritanceLevel > 1)
                return false;

            // If the SubcontainersOnly flag is true, look for only SubcontainersOnly = true
            if (InheritanceOptions.HasFlag(SecurityInheritanceOptions.SubcontainersOnly) && isContainer)
                return true;

            if (InheritanceOptions.HasFlag(SecurityInheritanceOptions.ChildrenOnly) && !isContainer)
                return true;

            return false;
        }

        /// <summary>
        /// A null sequence leaves the target untouched; otherwise both lists are read, each code is
        /// granted in order, and both lists are written back even if nothing changed.
        /// </summary>
        public static void GrantPermissions(IRightsHolder target, IEnumerable<int> permissions)
        {
            if (null == permissions)
                return;
            var grants = target.GetGrantedRights();
            var denies = target.GetDeniedRights();

            foreach (var p in permissions)
            {
                GrantPermission(grants, denies, p);
            }

            target.SetGrantedRights(grants);
            target.SetDeniedRights(denies);
        }

        /// <summary>
        /// Same read, modify and write-back pattern as GrantPermissions, applying DenyPermission to
        /// each code.
        /// </summary>
        public static void DenyPermissions(IRightsHolder target, IEnumerable<int> permissions)
        {
            if (null == permissions)
                return;
            var grants = target.GetGrantedRights();
            var denies = target.GetDeniedRights();

            foreach (var p in permissions)
                DenyPermission(grants, denies, p);
            target.SetGrantedRights(grants);
            target.SetDeniedRights(denies);
        }

        /// <summary>
        /// Grants one code: AllRights replaces both lists with a single grant and skips
        /// implications; any other code is added to grants and removed from denies, and each
        /// directly implied code is treated the same way. Example: granting 65536 while 1 is denied
        /// leaves grants holding 65536, 1 and 2, and removes 1 from denies.
        /// </summary>
        private static void GrantPermission(IList<int> grants, IList<int> denies, int permission)
        {
            if (AllRights == permission)
            {
                grants.Clear();
                denies.Clear();
                grants.Add(AllRights);
                return;
            }

            AddGrantAndRemoveDeny(grants, denies, permission);
            int[] impliedValues;

            if (ImpliedPermissions.TryGetValue(permission, out impliedValues))
            {
                foreach (var implied in impliedValues)
                    AddGrantAndRemoveDeny(grants, denies, implied);
            }
        }

        // PERF: only use when you have to
        public static void GrantPermission(IRightsHolder target, int permission)
        {
            // Each call does a full read and write-back of both lists, while the multi-code
            // overloads do one round trip for all their codes.
            var grants = target.GetGrantedRights();
            var denies = target.GetDeniedRights();
            GrantPermission(grants, denies, permission);
            target.SetGrantedRights(grants);
            target.SetDeniedRights(denies);
        }

        /// <summary>
        /// Takes enum values; each is cast to its integer code before being granted.
        /// </summary>
        public static void GrantPermissions(IRightsHolder target, params SecurityPermission[] permissions)
        {
            var grants = target.GetGrantedRights();
            var denies = target.GetDeniedRights();

            foreach (var p in permissions)
            {
                GrantPermission(grants, denies, (int)p);
            }
            target.SetGrantedRights(grants);
            target.SetDeniedRights(denies);
        }

        public static void GrantPermissions(IRightsHolder target, params int[] permissions)
        {
            var grants = target.GetGrantedRights();
            var denies = target.GetDeniedRights();

            foreach (var p in permissions)
            {
                GrantPermission(grants, denies, p);
            }
            target.SetGrantedRights(grants);
            target.SetDeniedRights(denies);
        }

        /// <summary>
        /// Moves one code from denies to grants without creating a duplicate grant; used for the
        /// code itself and for each implied code.
        /// </summary>
        private static void AddGrantAndRemoveDeny(IList<int> grants, IList<int> denies, int permissionToAdd)
        {
            if (denies.Contains(permissionToAdd))
                denies.Remove(permissionToAdd);
            if (!grants.Contains(permissionToAdd))
                grants.Add(permissionToAdd);
        }

        /// <summary>
        /// Removes only the exact code, leaving the codes it implies granted, and writes back only
        /// when the code was present.
        /// </summary>
        public static void RemoveGrant(IRightsHolder target, int permissionToRemove)
        {
            var grants = target.GetGrantedRights();
            if (grants.Contains(permissionToRemove))
            {
                grants.Remove(permissionToRemove);
                target.SetGrantedRights(grants);
            }
        }

        /// <summary>
        /// Denies one code and, through ImpliedDenies, every code that implies it. Example: denying
        /// 1 removes 1, 2, 32, 8, 16, 65536, 131072 and 512 from grants and adds them all to
        /// denies.
        /// </summary>
        private static void DenyPermission(IList<int> grants, IList<int> denies, int permission)
        {
            // For AllRights both lists are cleared before the general step runs; because AllRights
            // has no ImpliedDenies entry and the add skips duplicates, denies ends up holding only
            // AllRights.
            if (AllRights == permission)
            {
                grants.Clear();
                denies.Clear();
                denies.Add(AllRights);
            }

            AddDenyAndRemoveGrant(grants, denies, permission);
            List<int> impliedValues;

            if (ImpliedDenies.TryGetValue(permission, out impliedValues))
            {
                for (var x = 0; x < impliedValues.Count; x++)
                {
                    AddDenyAndRemoveGrant(grants, denies, impliedValues[x]);
                }
            }
        }

        public static void DenyPermission(IRightsHolder target, int permission)
        {
            var grants = target.GetGrantedRights();
            var denies = target.GetDeniedRights();
            DenyPermission(grants, denies, permission);
            target.SetGrantedRights(grants);
            target.SetDeniedRights(denies);
        }

        /// <summary>
        /// Removes only the exact code from denies; codes that were denied by implication stay
        /// denied.
        /// </summary>
        public static void RemoveDeny(IRightsHolder target, int permissionToRemove)
        {
            var denies = target.GetDeniedRights();
            if (denies.Contains(permissionToRemove))
            {
                denies.Remove(permissionToRemove);
                target.SetDeniedRights(denies);
            }
        }

        /// <summary>
        /// Clears the code from both lists; each half writes back separately and only if its list
        /// changed.
        /// </summary>
        public static void RemovePermission(IRightsHolder target, int permissionToRemove)
        {
            RemoveGrant(target, permissionToRemove);
            RemoveDeny(target, permissionToRemove);
        }

        private static void AddDenyAndRemoveGrant(IList<int> grants, IList<int> denies, int permissionToAdd)
        {
            if (grants.Contains(permissionToAdd))
                grants.Remove(permissionToAdd);
            if (!denies.Contains(permissionToAdd))
                denies.Add(permissionToAdd);
        }

        // Get single level implied values
        public static IList<int> GetImpliedPermissionsForGrant(int permission)
        {
            // Returns the table's own fixed-size array rather than a copy, or a new empty array
            // when the code implies nothing.
            int[] impliedValues;

            if (ImpliedPermissions.TryGetValue(permission, out impliedValues))
            {
                return impliedValues;
            }

            return new int[0];
        }

        /// <summary>
        /// Returns the live list held in ImpliedDenies, so changes made through the result alter
        /// later denies; an unknown code gets a new empty list.
        /// </summary>
        public static IList<int> GetImpliedPermissionsForDeny(int permission)
        {
            List<int> impliedValues;

            if (ImpliedDenies.TryGetValue(permission, out impliedValues))
            {
                return impliedValues;
            }

            return new List<int>();
        }

        /// <summary>
        /// Builds the lists from scratch, applying all denies before all grants, so a code in both
        /// inputs ends up granted. Example: denying 1 and granting 2 gives grants 2 and 1, while
        /// denies keep the other six codes that imply 1.
        /// </summary>
        public static void ReplacePermissions(IRightsHolder target, IEnumerable<int> grantPermissions, IEnumerable<int> denyPermissions)
        {
            List<int> grants = new List<int>();
            List<int> denies = new List<int>();
            if (null != denyPermissions)
            {
                foreach (var p in denyPermissions)
                    DenyPermission(grants, denies, p);
            }
            if (null != grantPermissions)
            {
                foreach (var p in grantPermissions)
                    GrantPermission(grants, denies, p);
            }
            target.SetGrantedRights(grants);
            target.SetDeniedRights(denies);
        }

        /// <summary>
        /// Works like ReplacePermissions, but starts from the target's current lists instead of
        /// empty ones.
        /// </summary>
        public static void AddPermissions(IRightsHolder target, IEnumerable<int> grantPermissions, IEnumerable<int> denyPermissions)
        {
            var grants = target.GetGrantedRights();
            var denies = target.GetDeniedRights();

            if (null != denyPermissions)
            {
                foreach (var p in denyPermissions)
                    DenyPermission(grants, denies, p);
            }
            if (null != grantPermissions)
            {
                foreach (var p in grantPermissions)
                    GrantPermission(grants, denies, p);
            }
            target.SetGrantedRights(grants);
            target.SetDeniedRights(denies);
        }

        /// <summary>
        /// Joins codes with commas and no spaces, e.g. [2, 1] becomes "2,1"; null or empty input
        /// returns null rather than an empty string.
        /// </summary>
        public static string RightsToString(ICollection<int> source)
        {
            if (null == source || source.Count == 0)
                return null;
            StringBuilder result = new StringBuilder();
            foreach (int right in source)
            {
                if (result.Length > 0)
                    result.Append(",");
                result.Append(right.ToString());
            }
            return result.ToString();
        }

        /// <summary>
        /// Reverses RightsToString: "2,1" gives [2, 1], and null or empty input gives an empty
        /// list; a blank or non-numeric piece, as in "2,", makes int.Parse throw a FormatException.
        /// </summary>
        public static IList<int> BuildCache(string source)
        {
            if (string.IsNullOrEmpty(source))
                return new List<int>();
            return source.Split(',').Select(n => int.Parse(n)).ToList();
        }
    }
}
