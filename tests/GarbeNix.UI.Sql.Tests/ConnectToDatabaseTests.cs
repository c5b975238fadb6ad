using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using GarbeNix.UI.CommandLinks;
using GarbeNix.UI.Sql.Controls;
using GarbeNix.UI.Sql.Dialog;
using GarbeNix.UI.Sql.Properties;
using Xunit;

namespace GarbeNix.UI.Sql.Tests
{
    public class ConnectToDatabaseTests
    {
        // Nothing listens on port 1 here, so the connection attempt fails at once.
        private const string ClosedServer = "Data Source=127.0.0.1,1;Initial Catalog=master;User ID=tester;Password=secret;Connect Timeout=3";

        [Fact]
        public void ConnectingToAClosedPortShowsCouldNotConnectAndKeepsTheDialogOpen()
        {
            bool opened = false;
            bool stillOpenAfterError = false;
            string errorCaption = null;
            string errorText = null;
            string testError = null;

            using (var dialog = new ConnectToDatabase(ClosedServer))
            {
                var openTimer = new Timer { Interval = 200 };
                openTimer.Tick += (s, e) =>
                {
                    openTimer.Stop();
                    opened = dialog.Visible;

                    // The connect click opens the error box modally; this timer answers it.
                    var errorTimer = new Timer { Interval = 200 };
                    errorTimer.Tick += (s2, e2) =>
                    {
                        Form box = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f != dialog && f.Visible);
                        if (box != null)
                        {
                            errorTimer.Stop();
                            errorCaption = box.Text;
                            FieldInfo text = box.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic);
                            errorText = text != null ? (string)text.GetValue(box) : null;
                            box.Close();
                        }
                    };
                    errorTimer.Start();

                    Control connect = Find(dialog, c => c is CommandLinkControl && c.Text == Strings.Global_OK);
                    typeof(Control).GetMethod("OnClick", BindingFlags.Instance | BindingFlags.NonPublic)
                        .Invoke(connect, new object[] { System.EventArgs.Empty });
                    errorTimer.Dispose();

                    stillOpenAfterError = dialog.Visible;
                    testError = ((DatabaseConnector)Find(dialog, c => c is DatabaseConnector)).LastTestErrorMessage;
                    dialog.Close();
                };
                openTimer.Start();
                dialog.ShowDialog();
                openTimer.Dispose();

                Assert.Null(dialog.Result);
            }

            Assert.True(opened);
            Assert.Equal(Application.ProductName, errorCaption);
            Assert.True(stillOpenAfterError);
            Assert.False(string.IsNullOrEmpty(testError));
            if (errorText != null)
            {
                Assert.StartsWith(Strings.ConnectToDatabase_CouldNotConnectToServer, errorText);
                Assert.Contains(testError, errorText);
            }
        }

        private static Control Find(Control parent, System.Func<Control, bool> match)
        {
            foreach (Control child in parent.Controls)
            {
                if (match(child))
                {
                    return child;
                }

                Control inner = Find(child, match);
                if (inner != null)
                {
                    return inner;
                }
            }

            return null;
        }
    }
}
