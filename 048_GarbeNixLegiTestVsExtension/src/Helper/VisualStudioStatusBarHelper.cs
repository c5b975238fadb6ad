using System;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Security.Permissions;
using EnvDTE;
using Microsoft.VisualStudio.Shell;
using Microsoft.VisualStudio.Shell.Interop;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;

namespace GarbeNix.LegiTest.VsExtension.Helper
{
    /// <summary>
    /// Represents a helper class used to set the VS Status Bar.
    /// </summary>
    public class VisualStudioStatusBarHelper : IMessageLogger
    {
        #region private fields

        private readonly IVsStatusbar _vsStatusBar;
        /// <summary>
        /// Boxed once as a short so the same object can be handed to any status bar call that takes
        /// an object; it never changes.
        /// </summary>
        private readonly object _busyAnimation = (short)0;

        #endregion

        #region public properties

        /// <summary>
        /// The currently available IVsStatusBar.
        /// </summary>
        public IVsStatusbar VsStatusBar
        {
            get { return _vsStatusBar; }
        }

        /// <summary>
        /// The value that tells VS to display the busy animation.
        /// </summary>
        public object BusyAnimation
        {
            get { return _busyAnimation; }
        }

        #endregion

        #region ctor

        /// <summary>
        /// Sets the reference to the VsStatusBar.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "External exception types unknown")]
        public VisualStudioStatusBarHelper()
        {
            // Any failure getting the service leaves the field null, and both LogMessage overloads
            // then return without doing anything.
            try
            {
                _vsStatusBar = (IVsStatusbar)Package.GetGlobalService(typeof(SVsStatusbar));
            }
            catch (Exception)
            {
                _vsStatusBar = null;
            }
        }

        #endregion

        #region public methods

        /// <summary>
        /// Logs a message to the Visual Studio status bar. It'll only log if the status bar isn't already frozen.
        /// </summary>
        /// <param name="message">The message to log.</param>
        public void LogMessage(string message)
        {
            if (this._vsStatusBar == null || string.IsNullOrWhiteSpace(message)) return;

            var isFrozen = 0;
            // A failing IsFrozen call is treated like a frozen bar, so text someone else has
            // frozen is never overwritten.
            if (this._vsStatusBar.IsFrozen(out isFrozen) != 0 || isFrozen != 0) return;

            // The finally block always unfreezes, so this call never leaves the bar frozen, even
            // when SetText throws.
            try {
                this._vsStatusBar.SetText(message);
                this._vsStatusBar.FreezeOutput(1);
            } finally {
                this._vsStatusBar.FreezeOutput(0);
            } // try/finally
        } // LogMessage()

        /// <summary>
        /// Logs a message to the Visual Studio status bar. It'll only log if the status bar isn't already frozen.
        /// </summary>
        /// <param name="level">The level of the message.</param>
        /// <param name="message">The message to log.</param>
        public void LogMessage(GenerationLogMessageLevel level, string message)
        {
            if (this._vsStatusBar == null || string.IsNullOrWhiteSpace(message)) return;

            var isFrozen = 0;
            // Same guards as the plain overload: no status bar, blank text or a frozen bar means
            // nothing is shown.
            if (this._vsStatusBar.IsFrozen(out isFrozen) != 0 || isFrozen != 0) return;

            try {
                // The level shows by its enum name, so a level named X with message "Saved" shows
                // "[X] - Saved".
                this._vsStatusBar.SetText(string.Format(CultureInfo.CurrentCulture,
                    "[{0}] - {1}", level, message));
                this._vsStatusBar.FreezeOutput(1);
            } finally {
                this._vsStatusBar.FreezeOutput(0);
            } // try/finally
        } // LogMessage()

        #endregion
    } // VisualStudioStatusBarHelper
} // GarbeNix.LegiTest.VsExtension.Helper
