using System;
using System.Linq;
using System.Windows.Forms;
using GarbeNix.Common.Messages;
using GarbeNix.UI.Activities;
using Telerik.WinControls.UI;
using Xunit;

namespace GarbeNix.UI.Extended.Tests
{
    public class ActivityMonitorTests
    {
        private static Control Find(Control parent, Func<Control, bool> match)
        {
            foreach (Control child in parent.Controls)
            {
                if (match(child)) return child;
                var inner = Find(child, match);
                if (inner != null) return inner;
            }

            return null;
        }

        [Fact]
        public void MonitorWindowOpensWithTheActivityTitleAndItsMessages()
        {
            var activity = new StepActivity("Deploy packages", 2);
            activity.AddRootMessage("Connecting to the server", StatusMessageType.Information);
            activity.AddRootMessage("Package rejected", StatusMessageType.Warning);

            using (var monitor = new ActivityMonitor(new ActivityState(activity)))
            {
                monitor.Show();
                Application.DoEvents();

                Assert.True(monitor.Visible);
                Assert.NotNull(Find(monitor, c => c is Branding.MirrorHeader && c.Text == "Deploy packages"));
                var tree = (RadTreeView)Find(monitor, c => c is RadTreeView);
                var root = tree.Nodes.Single();
                Assert.Equal("Deploy packages", root.Text);
                Assert.Equal(new[] { "Connecting to the server", "Package rejected" }, root.Nodes.Select(x => x.Text).ToArray());
                monitor.Close();
            }
        }
    }
}
