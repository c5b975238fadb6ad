using System;
using System.Linq;
using System.Windows.Forms;

namespace GarbeNix.UI.Tests
{
    /// <summary>
    /// Lets a test act on a modal form: a timer on the calling thread finds the open form with the
    /// given caption and hands it to the action, which answers it.
    /// </summary>
    internal static class ModalDialog
    {
        public static T Answer<T>(string caption, Action<Form> answer, Func<T> showModal)
        {
            var timer = new Timer { Interval = 200 };
            timer.Tick += (s, e) =>
            {
                Form form = Application.OpenForms.Cast<Form>().FirstOrDefault(x => x.Text == caption && x.Visible);
                if (form != null)
                {
                    timer.Stop();
                    answer(form);
                }
            };
            timer.Start();
            try
            {
                return showModal();
            }
            finally
            {
                timer.Dispose();
            }
        }

        public static Control Find(Control parent, Func<Control, bool> match)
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
