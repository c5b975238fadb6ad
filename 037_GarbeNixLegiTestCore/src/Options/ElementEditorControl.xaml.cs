/*
 * WPF user control that hosts whichever editor ElementEditorControlViewModel chooses for an
 * element or asset, and passes SetElement, SetAsset and CommitChanges straight through to it.
 */
using System.Windows;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.UI.Dialog;

namespace GarbeNix.LegiTest.Core.Options
{
	/// <summary>
	/// Interaction logic for ElementEditorControl.xaml
	/// </summary>
	public partial class ElementEditorControl
	{
        readonly ElementEditorControlViewModel _viewModel;

		public static readonly DependencyProperty EmptyPromptProperty =
            DependencyProperty.Register("EmptyPrompt", typeof(string), typeof(ElementEditorControl),
                new PropertyMetadata(null, OnEmptyPromptChanged));

        /// <summary>
        /// Forwards each new EmptyPrompt value to the placeholder control's text. A null or empty
        /// value brings back its default prompt.
        /// </summary>
        static void OnEmptyPromptChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var control = d as ElementEditorControl;

            if (control != null)
            {
                control._viewModel.DefaultControl.Text = (string) e.NewValue;
            }
        }

        public string EmptyPrompt
        {
            get
            {
                return (string)GetValue(EmptyPromptProperty);
            }
            set
            {
                SetValue(EmptyPromptProperty, value);
            }
        }

        public IInstantiableComponent Component
        {
            get
            {
                return _viewModel.Component;
            }
        }

		public ElementEditorControl()
		{
			InitializeComponent();
            // The view model is the data context of the inner grid, so bindings inside the layout
            // resolve against it. Its dialog provider is tied to this control and is used to
            // report errors while loading editors.
            layoutGrid.DataContext = _viewModel = new ElementEditorControlViewModel(ExtendedDialogProviderFactory.ForWpfObject(this));
		}

		public void CommitChanges()
		{
			_viewModel.CommitChanges();
		}

		public void SetElement(IEditableElement element)
		{
			_viewModel.SetElement(element);
		}

		public void SetAsset(ITestSuite owningSuite, ITestAsset asset)
		{
			_viewModel.SetAsset(owningSuite, asset);
		}
	}
}
