using System.Reflection;
using System.Windows.Forms;
using GarbeNix.UI.Sql.Controls;
using Xunit;

namespace GarbeNix.UI.Sql.Tests
{
    public class DatabaseConnectorChangePasswordTests
    {
        // The prompt that a login whose password must change gets; Escape leaves it without changing anything.
        [Fact]
        public void ThePasswordChangePromptOpensAndEscapeCancelsIt()
        {
            bool opened = false;

            using (var dialog = new DatabaseConnectorChangePassword("Data Source=127.0.0.1,1;User ID=tester;Password=old"))
            {
                dialog.Shown += (s, e) =>
                {
                    opened = dialog.Visible;
                    typeof(Control).GetMethod("OnKeyDown", BindingFlags.Instance | BindingFlags.NonPublic)
                        .Invoke(dialog, new object[] { new KeyEventArgs(Keys.Escape) });
                };

                Assert.Equal(DialogResult.Cancel, dialog.ShowDialog());
            }

            Assert.True(opened);
        }
    }
}
