/*
 * Checks RightsHelper edits to the granted and denied rights strings of an access control entry.
 * Also checks NotificationAlertConfiguration include and exclude matching, its Serialize and
 * Deserialize round trip, and its text description. Sorted parses a rights string with BuildCache
 * and sorts it, so the order of values in the string does not matter.
 */
using System.Linq;
using RenroTia.adTempus.EntityCore;
using RenroTia.adTempus.Shared;
using Xunit;

namespace EntityCoreTests
{
    public class RightsAndAlertTests
    {
        private static int[] Sorted(string rights)
        {
            return RightsHelper.BuildCache(rights).OrderBy(r => r).ToArray();
        }

        [Fact]
        public void GrantAndDenyCarryTheirImpliedRights()
        {
            var entry = new AccessControlEntryDTO { GrantedRightsString = "8", DeniedRightsString = "2,4" };

            // Granting 65536 is expected to add 1 and 2 as well, keep the existing 8, and remove 2
            // from the denied list, leaving "4".
            RightsHelper.GrantPermission(entry, 65536);
            Assert.Equal(new[] { 1, 2, 8, 65536 }, Sorted(entry.GrantedRightsString));
            Assert.Equal("4", entry.DeniedRightsString);

            // Denying 1 must clear the granted string to null, not to empty, and deny the nine
            // listed values.
            RightsHelper.DenyPermission(entry, 1);
            Assert.Null(entry.GrantedRightsString);
            Assert.Equal(new[] { 1, 2, 4, 8, 16, 32, 512, 65536, 131072 }, Sorted(entry.DeniedRightsString));

            // Granting AllRights must collapse the granted string to the single value 1048576 and
            // clear the denied string to null.
            RightsHelper.GrantPermissions(entry, RightsHelper.AllRights);
            Assert.Equal("1048576", entry.GrantedRightsString);
            Assert.Null(entry.DeniedRightsString);
        }

        [Fact]
        public void AlertFilterAppliesIncludeAndExcludeLists()
        {
            var filter = new NotificationAlertConfiguration();
            // A new filter with empty lists matches every category and message type.
            Assert.True(filter.MatchesCategory(9));
            Assert.True(filter.MatchesMessageType(MessageType.Success));

            filter.IncludeCategories.AddRange(new[] { 3, 5 });
            filter.ExcludeCategories.Add(5);
            filter.ExcludeMessageIDs.Add(7);
            filter.IncludeMessageTypes.Add(MessageType.Fail);

            Assert.True(filter.MatchesCategory(3));
            // An exclude entry wins over an include for 5; 4 fails because it is missing from a
            // non-empty include list. IDs have only an exclude list, so 8 passes.
            Assert.False(filter.MatchesCategory(5));
            Assert.False(filter.MatchesCategory(4));
            Assert.True(filter.MatchesMessageID(8));
            Assert.False(filter.MatchesMessageID(7));
            // With Fail included the filter is expected to admit Error as well, but not Warning.
            Assert.True(filter.MatchesMessageType(MessageType.Error));
            Assert.False(filter.MatchesMessageType(MessageType.Warning));
        }

        [Fact]
        public void AlertFilterSerializesAndDescribesItself()
        {
            var filter = new NotificationAlertConfiguration { IncludeAlertsOnly = false };
            filter.IncludeMessageTypes.AddRange(new[] { MessageType.Error, MessageType.Warning });
            filter.IncludeCategories.AddRange(new[] { 3, 5 });
            filter.ExcludeMessageIDs.Add(7);

            var read = NotificationAlertConfiguration.Deserialize(filter.Serialize());

            // The description lists included types and categories, then ". Exclude: " and the IDs.
            // IncludeAlertsOnly false and the empty ExcludeCategories must survive the round trip.
            Assert.Equal("Include: Error, Warning; Category: 3, 5. Exclude: IDs: 7", read.GetDescription());
            Assert.False(read.IncludeAlertsOnly);
            Assert.Empty(read.ExcludeCategories);
        }
    }
}
