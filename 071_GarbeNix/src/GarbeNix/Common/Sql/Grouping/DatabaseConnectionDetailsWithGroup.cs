/*
 * Pairs a connection string with the group it belongs to. GroupName returns an empty string when
 * no group is attached, so callers can show or sort by it without a null check.
 */
namespace GarbeNix.Common.Sql.Grouping
{
    public class DatabaseConnectionDetailsWithGroup
    {
        public DatabaseConnectionDetailsWithGroup(string connectionDetails, GroupEntry group)
        {
            ConnectionDetails = connectionDetails;
            Group = group;
        }

        public string ConnectionDetails { get; private set; }
        public GroupEntry Group { get; private set; }

        public string GroupName
        {
            get
            {
                if (Group != null)
                {
                    return Group.GroupName;
                }

                return string.Empty;
            }
        }
    }
}
