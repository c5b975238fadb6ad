using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using GarbeNix.TaskFactory.ConnectionManagers.Dynamics.UI;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Design;
using Xunit;
using Application = System.Windows.Forms.Application;

// Mono's WinForms runs one message loop at a time: the editor tests of this assembly run one after another.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.Tests
{
    using DynamicsConnectionManager = GarbeNix.TaskFactory.ConnectionManagers.Dynamics.DynamicsConnectionManager;

    /// <summary>
    /// The Dynamics CRM connection's WinForms editor, made from the UITypeName its connection manager names, shows the
    /// saved settings and writes the user's change back; nothing here needs the CRM server.
    /// </summary>
    public class DynamicsEditorTests
    {
        [Fact]
        public void DynamicsConnectionEditorShowsTheSavedUserAndSavesTheChangedOrganization()
        {
            var package = new Package();
            var connection = package.Connections.Add(typeof(DynamicsConnectionManager).AssemblyQualifiedName);
            var manager = (DynamicsConnectionManager)connection.InnerObject;
            manager.ServerHost = "127.0.0.1";
            manager.ServerUser = "alice";
            manager.OrganizationName = "Org1";
            var uiTypeName = ((DtsConnectionAttribute)typeof(DynamicsConnectionManager).GetCustomAttributes(typeof(DtsConnectionAttribute), false).Single()).UITypeName;
            var editor = (IDtsConnectionManagerUI)System.Activator.CreateInstance(typeof(DynamicsConnectionForm).Assembly.GetType(uiTypeName.Split(',')[0], true));
            editor.Initialize(connection, null);

            // Once the form is up: note the user name it shows, pick another organization and a timeout, click OK.
            var boxes = new List<string>();
            string shownUser = null;
            int ticks = 0;
            bool saved;
            using (var timer = new Timer { Interval = 100 })
            {
                timer.Tick += (s, e) =>
                {
                    var forms = Application.OpenForms.Cast<Form>().ToList();
                    foreach (var box in forms.Where(f => !(f is DynamicsConnectionForm) && f.Visible)) { boxes.Add(box.Text); box.Close(); }
                    var form = forms.OfType<DynamicsConnectionForm>().FirstOrDefault(f => f.Visible);
                    if (form != null && ticks >= 0)
                    {
                        ticks = -1;
                        shownUser = form.Controls.Find("UserNameTextbox", true).Single().Text;
                        form.Controls.Find("OrganizationCombobox", true).Single().Text = "Org2";
                        form.Controls.Find("TimeoutTextbox", true).Single().Text = "90";
                        ((IButtonControl)form.Controls.Find("OkButton", true).Single()).PerformClick();
                    }
                    else if (ticks >= 0 && ++ticks > 100) forms.ForEach(f => f.Close());
                };
                timer.Start();
                saved = editor.Edit(null, package.Connections, null);
            }

            Assert.True(saved, string.Join("; ", boxes));
            Assert.Equal("alice", shownUser);
            Assert.Equal("Org2", manager.OrganizationName);
            Assert.Equal(90, manager.ServerTimeout);
            Assert.Equal("127.0.0.1", manager.ServerHost);
        }

        [Fact]
        public void TestConnectionWithNoServerTypeOrVersionChosenShowsTheErrorInABox()
        {
            // Opened without a connection manager, the form leaves both lookups empty.
            var shown = new List<string>();
            bool clicked = false;
            int ticks = 0;
            using (var form = new DynamicsConnectionForm())
            using (var timer = new Timer { Interval = 100 })
            {
                form.Initialize(null, null, null);
                timer.Tick += (s, e) =>
                {
                    var forms = Application.OpenForms.Cast<Form>().ToList();
                    foreach (var box in forms.Where(f => f != form && f.Visible))
                    {
                        shown.Add((string)box.GetType().GetField("msgbox_text", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)?.GetValue(box) ?? box.GetType().Name);
                        box.Close();
                    }
                    if (form.Visible && !clicked)
                    {
                        clicked = true;
                        form.BeginInvoke(new MethodInvoker(() =>
                        {
                            ((IButtonControl)form.Controls.Find("TestConnection", true).Single()).PerformClick();
                            form.Close();
                        }));
                    }
                    else if (++ticks > 100) forms.ForEach(f => f.Close());
                };
                timer.Start();
                form.ShowDialog();
            }

            // The unboxing error of the empty lookup is shown as the message, not thrown from the handler.
            Assert.StartsWith("Object reference not set to an instance of an object", Assert.Single(shown.Distinct()));
        }

        [Fact]
        public void PickingAVersionOrServerTypeWhileTheOtherLookupIsEmptyDoesNotThrow()
        {
            // Opened without a connection manager, both lookups start empty.
            using (var versionFirst = new DynamicsConnectionForm())
            using (var serverTypeFirst = new DynamicsConnectionForm())
            {
                ((DevExpress.XtraEditors.LookUpEdit)versionFirst.Controls.Find("VersionLookupEdit", true).Single()).EditValue = Dynamics.DynamicsConnection.VersionEnum.Crm2016;
                ((DevExpress.XtraEditors.LookUpEdit)serverTypeFirst.Controls.Find("ServerTypeLookupEdit", true).Single()).EditValue = Dynamics.DynamicsConnection.ServerTypeEnum.Live;

                Assert.Equal("", serverTypeFirst.Controls.Find("ServerURLTextbox", true).Single().Text);
            }
        }
    }
}
