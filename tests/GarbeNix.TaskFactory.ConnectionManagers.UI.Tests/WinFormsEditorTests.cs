using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using GarbeNix.TaskFactory.ConnectionManagers.Sharepoint;
using GarbeNix.TaskFactory.ConnectionManagers.UI.SharepointDocuments;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Design;
using Xunit;
using Application = System.Windows.Forms.Application;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.Tests
{
    /// <summary>
    /// The Sharepoint connection's WinForms editor, made from the UITypeName its connection manager names, edits a
    /// connection of a package as the designer does; the test plays the user and reads the saved connection string.
    /// </summary>
    public class WinFormsEditorTests
    {
        [Fact]
        public void SharepointConnectionEditorKeepsTheServerAndSavesTheChangedUserName()
        {
            var package = new Package();
            var connection = package.Connections.Add(typeof(SharepointDocumentsConnectionManager).AssemblyQualifiedName);
            ((SharepointDocumentsConnectionManager)connection.InnerObject).ServerURL = "http://127.0.0.1:8080/sites/docs";
            var uiTypeName = ((DtsConnectionAttribute)typeof(SharepointDocumentsConnectionManager).GetCustomAttributes(typeof(DtsConnectionAttribute), false).Single()).UITypeName;
            var editor = (IDtsConnectionManagerUI)System.Activator.CreateInstance(typeof(SharepointDocumentsConnectionUI).Assembly.GetType(uiTypeName.Split(',')[0], true));
            editor.Initialize(connection, null);

            // Once the form is up, the user types a user name and clicks OK; any other box is noted and closed.
            var boxes = new List<string>();
            int ticks = 0;
            bool saved;
            using (var timer = new Timer { Interval = 100 })
            {
                timer.Tick += (s, e) =>
                {
                    var forms = Application.OpenForms.Cast<Form>().ToList();
                    foreach (var box in forms.Where(f => !(f is SharepointDocumentsConnectionForm) && f.Visible)) { boxes.Add(box.Text); box.Close(); }
                    var form = forms.OfType<SharepointDocumentsConnectionForm>().FirstOrDefault();
                    if (form != null && ticks >= 0)
                    {
                        ticks = -1;
                        form.Controls.Find("UserNameTextbox", true).Single().Text = "ann";
                        ((IButtonControl)form.Controls.Find("OkButton", true).Single()).PerformClick();
                    }
                    else if (ticks >= 0 && ++ticks > 100) forms.ForEach(f => f.Close());
                };
                timer.Start();
                saved = editor.Edit(null, package.Connections, null);
            }

            Assert.True(saved, string.Join("; ", boxes));
            Assert.Contains("Username=ann;ServerURL=http://127.0.0.1:8080/sites/docs;", connection.ConnectionString);
        }
    }
}
