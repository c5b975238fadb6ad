using System;
using System.Diagnostics;
using System.Linq;
using System.Windows.Forms;
using GarbeNix.Common.ServiceProcess;
using GarbeNix.UI.ServiceProcess;
using GarbeNix.UI.TreeView.XmlViewer;
using Xunit;

namespace GarbeNix.UI.Tests
{
    public class ControlTests
    {
        [Fact]
        public void ClosingTheSelectedTabSelectsItsRightNeighbour()
        {
            using (var tabs = new PagedContainers.TabControl())
            {
                var left = new PagedContainers.TabPage();
                var middle = new PagedContainers.TabPage();
                var right = new PagedContainers.TabPage();
                tabs.TabPages.Add(left);
                tabs.TabPages.Add(middle);
                tabs.TabPages.Add(right);
                tabs.SelectedTab = middle;

                tabs.TabPages.Remove(middle);

                Assert.Same(right, tabs.SelectedTab);
            }
        }

        [Fact]
        public void MalformedXmlStringShowsTheNodesReadBeforeTheError()
        {
            using (var form = new Form())
            using (var viewer = new XmlViewerTreeView())
            {
                form.Controls.Add(viewer);
                form.Show();

                viewer.LoadXmlString("<order><line></order>");
                var watch = Stopwatch.StartNew();
                while (!viewer.Nodes.Any() && watch.Elapsed < TimeSpan.FromSeconds(10))
                {
                    Application.DoEvents();
                }

                Assert.Equal("<order>", viewer.Nodes.Single().Text);
                form.Close();
            }
        }

        [Fact]
        public void NumberAboveTheMinimumCanBeTypedDigitByDigit()
        {
            using (var box = new Input.NumericTextBox { MinValue = 10 })
            {
                box.AppendText("1");
                box.AppendText("2");

                Assert.Equal("12", box.Text);
            }
        }

        [Fact]
        public void ProcessThatThrowsEndsTheWaitWithAFailedResponse()
        {
            var response = WaitableProcessHandler<string, string>.HandleWaitableProcess(new FailingProcess(), "orders", null);

            Assert.False(response.Aborted);
            Assert.False(response.Succeeded);
            Assert.Equal("The server is not reachable.", response.ErrorMessage);
        }

        private class FailingProcess : ServiceProcessBase<string, string>
        {
            protected override string ProcessTitleInternal
            {
                get { return "Export"; }
            }

            protected override bool ShouldShowImmediatelyInternal
            {
                get { return false; }
            }

            protected override bool ShowsProgressInternal
            {
                get { return false; }
            }

            protected override WaitableProcessResponse<string> RunProcessInternal(string requestObject)
            {
                throw new InvalidOperationException("The server is not reachable.");
            }
        }
    }
}
