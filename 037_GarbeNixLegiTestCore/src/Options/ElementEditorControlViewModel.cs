/*
 * Chooses and holds the editor control for the current element or asset. SetElement and SetAsset
 * both go through SetComponent, which first commits the editor being replaced and then builds a
 * new one, making it ActiveControl when it is a UserControl. When no editor is available, or
 * building one throws, the placeholder DefaultControl is shown instead.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows.Controls;
using GalaSoft.MvvmLight;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Composition;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.UI.Dialog;

namespace GarbeNix.LegiTest.Core.Options
{
    internal class ElementEditorControlViewModel : ViewModelBase
    {
        private readonly IExtendedDialogProvider _dialogProvider;
        private UserControl _activeControl;

        public ElementEditorControlViewModel(IExtendedDialogProvider dialogProvider)
        {
            if (dialogProvider == null)
            {
                throw new ArgumentNullException("dialogProvider");
            }

            _dialogProvider = dialogProvider;
            _activeControl = DefaultControl = new ElementEditorDefaultContentControl();
        }

        public UserControl ActiveControl
        {
            get
            {
                return _activeControl;
            }
            set
            {
                // Raises a change notification only when a different control is set.
                if (Equals(_activeControl, value))
                {
                    return;
                }

                _activeControl = value;
                RaisePropertyChanged("ActiveControl");
            }
        }

        static ITestItemEditor GetEditor(IEditableElement element)
        {
            if (element == null)
            {
                return null;
            }

            // Elements without their own editor fall back to the generic property grid editor.
            return element.CreateUserEditorControl() ?? new ElementPropertyGridEditorControl();
        }

        static ITestItemEditor GetEditor(ITestSuite owningSuite, ITestAsset asset)
        {
            if (owningSuite == null || asset == null)
            {
                return null;
            }

            var gatherer = ElementManager.GetAssetGatherer(asset);

            // An asset with no gatherer, or whose gatherer returns no control, ends up with the
            // placeholder.
            return gatherer?.CreateUserEditorControl(owningSuite, asset);
        }

        public IInstantiableComponent Component { get; private set; }

        public void SetAsset(ITestSuite owningSuite, ITestAsset asset)
        {
            SetComponent(asset, () => GetEditor(owningSuite, asset));
        }

        public ElementEditorDefaultContentControl DefaultControl { get; }

        public void SetElement(IEditableElement element)
        {
            SetComponent(element, () => GetEditor( element ) );
        }

        public void CommitChanges()
        {
            var editor = ActiveControl as ITestItemEditor;
            editor?.Commit(null);
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Editor is composable - exceptions can't be predicted")]
        void SetComponent(IInstantiableComponent component, Func<ITestItemEditor> newEditorFactory)
        {
            try
            {
                // Component is updated first, so it refers to the new item even if loading its
                // editor fails.
                Component = component;
                var currentEditor = ActiveControl as ITestItemEditor;
                // Pending edits in the outgoing editor are committed, with no completion callback,
                // before that editor is replaced.
                currentEditor?.Commit(null);

                var newEditor = newEditorFactory();
                ApplyEditor(component, newEditor);
            }
            catch (Exception ex)
            {
                // Any exception from committing the old editor or creating the new one is
                // reported, and the placeholder is shown.
                _dialogProvider.ShowException(ex, "loading the editor", false, typeof(ElementEditorControlViewModel).Assembly);
                ActiveControl = DefaultControl;
            }
        }

        void ApplyEditor(IInstantiableComponent element, ITestItemEditor editor)
        {
            var newControl = editor as UserControl;
            // The editor must also be a UserControl to be displayed. The item is handed to it
            // before it becomes active.
            if (editor != null && newControl != null)
            {
                editor.SetEditableItem(element);
                ActiveControl = newControl;
            }
            else
            {
                ActiveControl = DefaultControl;
            }
        }
    }
}
