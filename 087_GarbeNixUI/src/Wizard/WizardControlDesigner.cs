using System.Drawing;
using System.Windows.Forms.Design;

namespace GarbeNix.UI.Wizard
{
    /// <summary>
    /// Represents the designer class associated to the WizardControl.
    /// </summary>
    public class WizardControlDesigner : ParentControlDesigner
    {
        private const int WmLeftButtonDown = 0x0201;

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the WizardControlDesigner class.
        /// </summary>
        public WizardControlDesigner()
        {
        }

        #endregion

        #region Overrides

        /// <summary>
        /// Processes Windows messages.
        /// </summary>
        /// <param name="m">
        /// The window message to process.
        /// </param>
        protected override void WndProc(ref System.Windows.Forms.Message m)
        {
            if (m.Msg == WmLeftButtonDown)
            {
                var wiz = Control as WizardControl;
                if (wiz != null)
                {
                    // LParam packs the client position as two signed 16-bit words, x low and y
                    // high. Casting through short keeps negative values, so 0xFFFF becomes -1.
                    int x = unchecked((short)(long)m.LParam);
                    int y = unchecked((short)((long)m.LParam >> 16));
                    wiz.InternalMouseDown(new Point(x, y));
                }
            }
            // The message is always forwarded after the wizard sees it, so the base designer
            // handling still runs.
            base.WndProc(ref m);
        }
        #endregion
    }
}
