using System;
using System.ComponentModel.Design;
using System.Runtime.InteropServices;
using GalaSoft.MvvmLight.Messaging;
using Microsoft.VisualStudio.Shell;
using Microsoft.VisualStudio.Shell.Interop;
using GarbeNix.LegiTest.Core.Enums;
using GarbeNix.LegiTest.VsExtension.Messages;
using GarbeNix.LegiTest.VsExtension.Views;

namespace GarbeNix.LegiTest.VsExtension
{
    // This class implements the tool window exposed by this package and hosts a user control.
    //
    // In Visual Studio tool windows are composed of a frame (implemented by the shell) and a pane, 
    // usually implemented by the package implementer.
    //
    // This class derives from the ToolWindowPane class provided from the MPF in order to use its 
    // implementation of the IVsWindowPane interface.
    [Guid("b18593ee-ad49-4891-bf3f-cf564778660d")]
    public sealed class TestSuiteComponentsToolWindow : ToolWindowPane
    {
        public TestSuiteComponentsToolWindow() : 
            base(null)
        {
            // Set the window title reading it from the resources.
            this.Caption = Resources.ToolWindowTitle;
            // Set the image that will appear on the tab of the window frame
            // when docked with an other window
            // The resource ID correspond to the one defined in the resx file
            // while the Index is the offset in the bitmap strip. Each image in
            // the strip being 16x16.
            this.BitmapResourceID = 301;
            this.BitmapIndex = 1;

            // 0x1000 must match the toolbar ID declared in the command table for the
            // PackageCommands group.
            this.ToolBar = new CommandID(LegiTestExtensionGuids.PackageCommands, 0x1000);
            this.Content = new TestSuiteComponentsToolbox();

        }

        /// <summary>
        /// Commands are registered here rather than in the constructor because GetService needs the
        /// pane to be sited, which has happened by the time OnToolWindowCreated is called.
        /// </summary>
        public override void OnToolWindowCreated()
        {
            base.OnToolWindowCreated();

            SetupCommands();
        }

        private void SetupCommands()
        {
            var mcs = GetService(typeof(IMenuCommandService)) as OleMenuCommandService;

            // Without the menu command service the toolbar buttons are left unbound.
            if (mcs == null)
            {
                return;
            }

            // The command IDs must match the command table: 0x0090 is add, 0x0091 is sort by
            // category and 0x0092 is sort alphabetically.
            AddCommand(mcs, LegiTestExtensionGuids.PackageCommands, 0x0090, OnAddItem, OnQueryAddItem);
            AddCommand(mcs, LegiTestExtensionGuids.PackageCommands, 0x0092, OnSortAlphabetically, OnQuerySortItems);
            AddCommand(mcs, LegiTestExtensionGuids.PackageCommands, 0x0091, OnSortCategorically, OnQuerySortItems);
        }

        private static void OnQuerySortItems(object sender, EventArgs e)
        {
            
        }

        /// <summary>
        /// The query handler is optional; passing null leaves the command with the default status.
        /// </summary>
        private static void AddCommand(IMenuCommandService mcs, Guid menuGroup, int commandId, EventHandler commandEvent, EventHandler queryEvent)
        {
            var menuCommandId = new CommandID(menuGroup, commandId);
            var menuItem = new OleMenuCommand(commandEvent, menuCommandId);
            if (queryEvent != null)
            {
                menuItem.BeforeQueryStatus += queryEvent;
            }

            mcs.AddCommand(menuItem);
        }

        private static void OnQueryAddItem(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// The toolbox is not referenced directly. Requests go out through the MVVM Light default
        /// messenger, so whichever view registered for the message handles it.
        /// </summary>
        private static void OnAddItem(object sender, EventArgs e)
        {
            Messenger.Default.Send(new AddItemRequestedMessage());
        }

        private static void OnSortCategorically(object sender, EventArgs e)
        {
            OnSortItems(SortKind.Categorically);
        }

        private static void OnSortAlphabetically(object sender, EventArgs e)
        {
            OnSortItems(SortKind.Alphabetically);
        }

        private static void OnSortItems(SortKind sortKind)
        {
            Messenger.Default.Send(new SortItemsRequestedMessage(sortKind));
        }
    }
}
