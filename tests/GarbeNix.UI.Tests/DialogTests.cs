using System.Linq;
using System.Windows.Forms;
using GarbeNix.UI.Dialog;
using Xunit;

namespace GarbeNix.UI.Tests
{
    public class DialogTests
    {
        [Fact]
        public void ErrorDialogOpensModallyUnderTheCaption()
        {
            bool opened = false;
            ModalDialog.Answer("Import", form =>
            {
                opened = form.Modal;
                form.Close();
            }, () =>
            {
                ErrorDialog.Show("Could not import", "The file is locked.", "Import", null);
                return 0;
            });

            Assert.True(opened);
        }

        [Fact]
        public void YesNoDialogReturnsTrueWhenYesIsChosen()
        {
            bool result = ModalDialog.Answer("Delete", form =>
            {
                var yes = (Button)ModalDialog.Find(form, c => c is Button && ((Button)c).DialogResult == DialogResult.Yes);
                if (yes != null)
                {
                    yes.PerformClick();
                }
                else
                {
                    form.DialogResult = DialogResult.Yes;
                }
            }, () => YesNoDialog.Show(DialogType.Question, "Delete the server?", "It will be removed from the list.", "Delete", null));

            Assert.True(result);
        }

        [Fact]
        public void InputBoxReturnsTheTextEnteredBeforeOk()
        {
            string value = null;
            bool linksFit = false;
            bool ok = ModalDialog.Answer("Rename", form =>
            {
                // A link taller than its row made the table and the link resize each other without end.
                linksFit = form.Controls[0].Controls.OfType<CommandLinks.CommandLinkControl>().All(c => c.Bottom <= form.ClientSize.Height);
                ModalDialog.Find(form, c => c is TextBox).Text = "Orders";
                var okLink = ModalDialog.Find(form, c => c is CommandLinks.CommandLinkControl && c.Text == Properties.Strings.Global_OK);
                okLink.GetType().GetMethod("OnClick", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)
                    .Invoke(okLink, new object[] { System.EventArgs.Empty });
            }, () => InputBox.Show("Rename", "New name of the table:", "Customers", out value));

            Assert.True(linksFit);
            Assert.True(ok);
            Assert.Equal("Orders", value);
        }
    }
}
