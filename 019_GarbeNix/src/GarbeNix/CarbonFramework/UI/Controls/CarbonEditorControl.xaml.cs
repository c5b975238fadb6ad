/*
 * A WPF user control that creates its own view model when constructed and binds that view model to
 * the root grid. Selecting an entry, reading the entry or parameters, and committing are all
 * passed on to that view model. The EmptyPrompt dependency property copies each new value into the
 * view model's default control text.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using GarbeNix.CarbonFramework.UI.ViewModel;
using GarbeNix.Common.Options;
using GarbeNix.UI.Helper;

namespace GarbeNix.CarbonFramework.UI.Controls
{
    /// <summary>
    /// Interaction logic for CarbonEditorControl.xaml
    /// </summary>
    public partial class CarbonEditorControl : UserControl, ICarbonEditorControl
    {
        private readonly CarbonEditorControlViewModel _viewModel;
        
        public static readonly DependencyProperty EmptyPromptProperty =
            DependencyProperty.Register("EmptyPrompt", typeof(string), typeof(CarbonEditorControl), new PropertyMetadata(null, OnEmptyPromptChanged));

        public CarbonEditorControl()
        {
            InitializeComponent();
            // The DataContext is set on RootGrid rather than on the control itself. This leaves
            // the control's own DataContext to whatever the parent supplies, so a host's bindings
            // on properties such as EmptyPrompt resolve against the host. The view model gets a
            // wrapper around this control's Dispatcher.
            RootGrid.DataContext = _viewModel = new CarbonEditorControlViewModel(new DispatcherWrapper(Dispatcher));
        }

        public string EmptyPrompt
        {
            get { return (string)GetValue(EmptyPromptProperty); }
            set { SetValue(EmptyPromptProperty, value); }
        }

        public ICarbonProviderEntry Entry
        {
            get { return _viewModel.Entry;  }
        }

        public IOptionGroup Parameters
        {
            get { return _viewModel.Parameters; }
        }

        public void SetCarbonProviderEntry(ICarbonProviderEntry entry)
        {
            // This overload has no current parameters to carry over, so it passes null for them.
            SetCarbonProviderEntry(entry, null);
        }

        public void SetCarbonProviderEntry(ICarbonProviderEntry entry, IOptionGroup currentParameters)
        {
            _viewModel.SetCarbonProviderEntry(entry, currentParameters);
        }

        public void TryCommit(Action<bool> onComplete)
        {
            _viewModel.TryCommit(onComplete);
        }

        static void OnEmptyPromptChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            // The callback is shared through the property metadata, so the cast only proceeds for
            // instances of this control.
            var c = d as CarbonEditorControl;
            if (c != null)
            {
                c._viewModel.DefaultControl.Text = (string)e.NewValue;
            }
        }
    }
}
