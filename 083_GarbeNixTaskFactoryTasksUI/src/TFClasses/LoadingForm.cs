using System.Drawing;
using System.Windows.Forms;

namespace GarbeNix.TaskFactory.Tasks.UI.TFClasses
{
    /// <summary>
    /// A small borderless window with a message, shown while an editor waits on slow work.
    /// </summary>
    public class LoadingForm : Form
    {
        private readonly Label _label;

        public LoadingForm()
        {
            _label = new Label { Dock = DockStyle.Fill, TextAlign = ContentAlignment.MiddleCenter };
            Controls.Add(_label);
            FormBorderStyle = FormBorderStyle.FixedToolWindow;
            StartPosition = FormStartPosition.CenterScreen;
            ShowInTaskbar = false;
            TopMost = true;
            ClientSize = new Size(300, 80);
            Text = "Loading";
        }

        public void SetLabelText(string text)
        {
            _label.Text = text;
        }
    }
}
