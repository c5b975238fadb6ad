/*
 * Window code-behind that builds its view model from the given token and generation outputs. That
 * one view model becomes both the window's data context and its ViewModel property.
 */
#pragma warning disable 1591

using System;
using System.Collections.Generic;
using System.Windows;

using GarbeNix.CarbonFramework.UI.ViewModel;
using GarbeNix.DocumentGen;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;

namespace GarbeNix.CarbonFramework.UI.Views
{
    /// <summary>
    /// Interaction logic for DocumentationGenerationCompleteDialog.xaml
    /// </summary>
    public partial class DocumentationGenerationCompleteDialog : Window
    {
        #region Constructors and Destructor

        public DocumentationGenerationCompleteDialog(Guid token, IList<DocumentationOutput> outputs)
        {
            InitializeComponent();
            // The dispatcher wrapper and the dialog provider both wrap this window, so the view
            // model works with this window's dispatcher and dialogs without referencing WPF types
            // directly.
            DataContext = ViewModel = new DocumentationGenerationCompleteDialogViewModel(
                token,
                new DispatcherWrapper(Dispatcher),
                ExtendedDialogProviderFactory.ForWpfObject(this),
                outputs);
        }

        #endregion

        #region Public Properties

        internal DocumentationGenerationCompleteDialogViewModel ViewModel { get; private set; }

        #endregion
    }
}
