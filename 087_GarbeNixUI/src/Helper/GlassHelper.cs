/*
 * Reads once, when the single shared instance is built, whether desktop composition is turned on.
 * When it is, ExtendGlass pushes the window frame's glass into a form's client area along the left
 * edge only, as wide as the wizard control's tab width. It then puts the wizard control into glass
 * mode and gives it the form.
 */
#region Namespace Importing Directives

using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows.Forms;

using GarbeNix.UI.Wizard;

#endregion

namespace GarbeNix.UI.Helper
{
    /// <summary>
    /// Applies Aero glass mode
    /// </summary>
    public sealed class GlassHelper
    {
        /// <summary>
        /// Creates new instance of GlassHelper class
        /// </summary>
        [SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", MessageId = "GarbeNix.UI.Helper.NativeMethods.DwmIsCompositionEnabled(System.Int32@)", Justification = "No alternate action.")]
        private GlassHelper()
        {
            // Stays 0 on systems older than major version 6, or if the call does not set it, so
            // GlassEnabled keeps its default of false.
            int enabled = 0;
            // The desktop window manager calls exist only from Windows Vista (major version 6) on.
            if (Environment.OSVersion.Version.Major >= 6)
            {
                NativeMethods.DwmIsCompositionEnabled(ref enabled);
                if (enabled > 0)
                {
                    GlassEnabled = true;
                }
            }
        }

        private static readonly object gInstanceLock = new object();
        /// <summary>
        /// The static initializer runs the constructor once, so GlassEnabled reflects composition
        /// as it was at that moment.
        /// </summary>
        private static readonly GlassHelper gInstance = new GlassHelper();

        /// <summary>
        /// Gets an instance of GlassHelper class
        /// </summary>
        public static GlassHelper Instance
        {
            get
            {
                lock (gInstanceLock)
                {
                    return gInstance;
                }
            }
        }

        /// <summary>
        /// Gets a value indicating whether glass is enabled
        /// </summary>
        public bool GlassEnabled { get; private set; }

        /// <summary>
        /// Extends the frame into the client area
        /// </summary>
        [SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", MessageId = "GarbeNix.UI.Helper.NativeMethods.DwmExtendFrameIntoClientArea(System.IntPtr,GarbeNix.UI.Helper.Margins@)", Justification = "No alternate action.")]
        public void ExtendGlass(Form glassForm, WizardControl wizardControl)
        {
            if (glassForm == null)
            {
                throw new ArgumentNullException("glassForm");
            }
            if (wizardControl == null)
            {
                throw new ArgumentNullException("wizardControl");
            }

            // With glass off, nothing happens and the wizard control is left as it was.
            if (GlassEnabled)
            {
                // Only the left margin is nonzero, so a ChunkyTabsWidth of 150 gives a 150-pixel
                // glass strip down the form's left side.
                Margins margins = new Margins()
                {
                    Bottom = 0,
                    Left = wizardControl.ChunkyTabsWidth,
                    Right = 0,
                    Top = 0
                };
                // Reading Handle creates the form's window if it does not exist yet; the call's
                // result is ignored.
                NativeMethods.DwmExtendFrameIntoClientArea(
                    glassForm.Handle, ref margins);
                wizardControl.GlassMode = true;
                wizardControl.GlassForm = glassForm;
            }
        }
    }
}
