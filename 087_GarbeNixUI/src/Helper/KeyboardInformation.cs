namespace GarbeNix.UI.Helper
{
    using System;
    using System.Windows.Forms;

    /// <summary>
    /// Provides static method for getting Keyboard information from the OS.
    /// </summary>
    public static class KeyboardInformation
    {
        /// <summary>
        /// Gets the initial delay in milliseconds between pressing
        /// a key down and repeated toggles.
        /// </summary>
        /// <value>Range of 250 to 1000.</value>
        public static int KeyboardInitialDelayMS
        {
            // KeyboardDelay runs from 0 to 3, so the delay is 250, 500, 750 or 1000 ms.
            get { return 250 + (SystemInformation.KeyboardDelay * 250); }
        }

        /// <summary>
        /// Gets the delay in milliseconds between repeated toggles of a held key.
        /// </summary>
        /// <value>Range of 28 to 400.</value>
        public static int KeyboardRepeatDelayMS
        {
            get
            {
                // KeyboardSpeed runs from 0 to 31, giving 400 down to 28 ms between repeats.
                return 400 - (SystemInformation.KeyboardSpeed * 12);
            }
        }
    }
}
