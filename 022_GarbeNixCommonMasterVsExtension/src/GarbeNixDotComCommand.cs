/*
 * Registers one menu command that opens a fixed web address. The package calls Initialize while it
 * initializes. The private constructor gets the menu command service through the package and adds
 * a MenuCommand keyed by the command-set GUID and CmdGarbeNixDotCom. The static Instance keeps the
 * created object referenced.
 */
using System;
using System.ComponentModel.Design;
using Microsoft.VisualStudio.Shell;

namespace GarbeNix.Common.MasterVsExtension
{
    internal sealed class GarbeNixDotComCommand
    {
        #region Private Fields

        private readonly Package _package;

        #endregion Private Fields

        #region Private Constructors

        private GarbeNixDotComCommand(Package package)
        {
            if (package == null)
                throw new ArgumentNullException("package");

            _package = package;

            // If the package returns no OleMenuCommandService, the constructor still finishes, but
            // no command is added.
            OleMenuCommandService commandService = ServiceProvider.GetService(typeof(IMenuCommandService)) as OleMenuCommandService;
            if (commandService != null)
            {
                var menuCommandId = new CommandID(Guids.GuidGarbeNixCmdSet, CommandIds.CmdGarbeNixDotCom);
                var menuItem = new MenuCommand(MenuItemCallback, menuCommandId);
                commandService.AddCommand(menuItem);
            }
        }

        #endregion Private Constructors

        #region Private Static Properties

        /// <summary>
        /// Each call to Initialize creates a new instance, replaces this one and adds the command
        /// again.
        /// </summary>
        private static GarbeNixDotComCommand Instance { get; set; }

        #endregion Private Static Properties

        #region Private Properties

        private IServiceProvider ServiceProvider => _package;

        #endregion Private Properties

        #region Public Methods

        public static void Initialize(Package package)
        {
            Instance = new GarbeNixDotComCommand(package);
        }

        #endregion Public Methods

        #region Private Methods

        private static void MenuItemCallback(object sender, EventArgs e)
        {
            VsShellUtilities.OpenBrowser("https://www.garbenix.com");
        }

        #endregion Private Methods
    }
}
