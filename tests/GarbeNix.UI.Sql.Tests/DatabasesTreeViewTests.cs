using System.Windows.Forms;
using GarbeNix.Common.Sql.ConnectivityChecking;
using GarbeNix.Common.Sql.Grouping;
using GarbeNix.UI.Sql.TreeView;
using Xunit;

namespace GarbeNix.UI.Sql.Tests
{
    public class DatabasesTreeViewTests
    {
        // DatabasesTreeView.StateImages: DoesNotExist is the sixth state image.
        private const int DoesNotExistStateImage = 5;

        [Fact]
        public void ARegistrationWhoseDatabaseIsMissingShowsTheDoesNotExistState()
        {
            const string registration = "Data Source=127.0.0.1,1;Initial Catalog=Orders;Integrated Security=True";
            ConnectivityChecker.Instance.SetConnectivityState(registration, ConnectivityTestStatus.DatabaseDoesNotExist);

            var list = new GroupingDatabaseList();
            var group = new GroupEntry("Reporting", false);
            group.Registrations.Add(registration);
            list.GroupEntries.Add(group);

            using (var tree = new DatabasesTreeView())
            {
                tree.SetSynchronizationObject(new DatabasesTreeViewSynchronizer(list), null, null);

                TreeNode registrationNode = tree.Nodes[0].Nodes[0].Nodes[0];
                Assert.Equal(DoesNotExistStateImage, registrationNode.StateImageIndex);
            }
        }
    }
}
