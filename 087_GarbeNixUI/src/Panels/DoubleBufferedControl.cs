using System.Windows.Forms;

namespace GarbeNix.UI.Panels
{
    /// <summary>
    /// Double buffered, selectable control that passes arrow keys on to its key down handling.
    /// </summary>
    public class DoubleBufferedControl : Control
    {
        public DoubleBufferedControl()
        {
            DoubleBuffered = true;
            SetStyle(ControlStyles.Selectable, true);
        }

        /// <summary>
        /// Sealed so subclasses cannot switch buffering off after the constructor has set it.
        /// </summary>
        protected sealed override bool DoubleBuffered
        {
            get { return base.DoubleBuffered; }
            set { base.DoubleBuffered = value; }
        }

        /// <summary>
        /// Arrow keys are consumed here so they reach OnKeyDown instead of moving focus to the next
        /// control; every other key is passed on to the base dialog key handling.
        /// </summary>
        protected override bool ProcessDialogKey(Keys keyData)
        {
            switch (keyData)
            {
                case Keys.Left:
                case Keys.Right:
                case Keys.Up:
                case Keys.Down:
                    OnKeyDown(new KeyEventArgs(keyData));
                    return true;

                default:
                    return base.ProcessDialogKey(keyData);
            }
        }
    }
}
