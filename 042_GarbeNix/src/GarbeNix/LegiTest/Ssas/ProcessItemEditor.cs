/*
 * Editor for processing a single SSAS item. Its view model gets a fresh Guid, a dispatcher
 * wrapper, and a dialog provider titled "Process SSAS Item". Commit requests from the view model
 * are passed on as RaiseCommitRequired. Commit reports success without checking anything, and
 * editable parameters are ignored.
 */
using System;
using System.Windows;

using GarbeNix.Common.Options;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Ssas.Actions;
using GarbeNix.LegiTest.Ssas.Enums;
using GarbeNix.LegiTest.Ssas.ViewModels;
using GarbeNix.UI.Helper;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

namespace GarbeNix.LegiTest.Ssas
{
    public partial class ProcessItemEditor : ElementEditor
    {
        public ProcessItemEditor(SsasItemType itemType, ProcessXmlaAction action)
        {
            InitializeComponent();

            DataContext = ViewModel = new ProcessItemEditorViewModel(Guid.NewGuid(), 
                new DispatcherWrapper(Dispatcher), VsDialogProviderFactory.CreateDialogProvider(this, "Process SSAS Item"),
                itemType, action);
            // Lets the view model signal the hosting editor that its changes need committing.
            ViewModel.CommitRequiredHandler += (o, args) => { RaiseCommitRequired(); };
        }

        public ProcessItemEditorViewModel ViewModel { get; }
        
        protected override void SetEditableParameters(IOptionGroup editableParameters)
        {
            
        }
        
        /// <summary>
        /// Reports ValidationResult.Valid straight away with no checks; a null callback is simply
        /// skipped.
        /// </summary>
        protected override void Commit(Action<IValidationResult> onComplete)
        {
            if (null != onComplete )
                onComplete(ValidationResult.Valid);
        }
    }
}
