using System;
using System.Reflection;
using System.Windows;
using GarbeNix.DocxPressConnector.Properties;
using GarbeNix.UI.Dialog;

namespace GarbeNix.DocxPressConnector.Views
{
    /// <summary>
    /// The dialogs of the connector's views, owned by the window that holds the view; exceptions
    /// go to the shared exception dialog.
    /// </summary>
    internal class ConnectorDialogProvider : DialogProvider, IExtendedDialogProvider
    {
        public ConnectorDialogProvider(DependencyObject view)
            : base(() => view.GetWinFormsHandle(), Strings.DocxPressQueryToolWindow_DOC_xPress_Metadata_Query)
        {
        }

        public void ShowException(Exception sourceException, string attemptedOperation, bool isExpected, Assembly callingAssembly)
        {
            ExceptionDialog.Show(sourceException, attemptedOperation, isExpected, callingAssembly, Owner);
        }
    }
}
