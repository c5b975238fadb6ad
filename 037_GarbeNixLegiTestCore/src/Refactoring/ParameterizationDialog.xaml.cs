/*
 * Runs the parameterization dialog for a test suite, optionally narrowed to one test object, and
 * afterwards writes the user's parameter mappings back into a parameter set. Both public
 * constructors chain to the private one, which loads the XAML and hooks Loaded before the view
 * model is created and set as DataContext. Scroll bar templates are swapped once, on the first
 * Loaded event. ApplyResultTo then matches each effective mapping by target element id and
 * property name and adds, renames or removes the matching entry in the given parameter set.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.UI.Helper;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

namespace GarbeNix.LegiTest.Core.Refactoring
{
    public partial class ParameterizationDialog
    {
        private readonly ParameterizationDialogViewModel _viewModel;

        /// <summary>
        /// Kept private so every public constructor runs InitializeComponent and hooks Loaded
        /// before any view model exists.
        /// </summary>
        private ParameterizationDialog()
        {
            InitializeComponent();
            Loaded += OnLoaded;
        }

        public ParameterizationDialog(ITestSuite testSuite)
            : this()
        {
            DataContext = _viewModel = new ParameterizationDialogViewModel(
                new DispatcherWrapper(Dispatcher),
                VsDialogProviderFactory.CreateDialogProvider(
                    this,
                    Strings.ParameterizationDialog_ParameterizationDialog_Parameterization),
                testSuite);
        }

        public ParameterizationDialog(ITestSuite testSuite, ITestObject testObject)
            : this()
        {
            // Same as the suite-only constructor, but also passes a test object to the view model.
            DataContext = _viewModel = new ParameterizationDialogViewModel(
                new DispatcherWrapper(Dispatcher),
                VsDialogProviderFactory.CreateDialogProvider(
                    this,
                    Strings.ParameterizationDialog_ParameterizationDialog_Parameterization),
                testSuite,
                testObject);
        }

        private void OnLoaded(object sender, RoutedEventArgs routedEventArgs)
        {
            // Unsubscribing keeps the template swap to one run even if Loaded is raised again.
            Loaded -= OnLoaded;

            ApplyScrollViewerPart("PART_VerticalScrollBar", "VerticalScrollBar");
            ApplyScrollViewerPart("PART_HorizontalScrollBar", "HorizontalScrollBar");
        }

        private void ApplyScrollViewerPart(string part, string resourceKey)
        {
            // Null when the part is missing or is not a ScrollBar, and that case is skipped below.
            var scrollBar = (TreeView.ScrollViewer.Template.FindName(part, TreeView.ScrollViewer) as ScrollBar);

            ControlTemplate scrollBarTemplate;
            try
            {
                // A missing resource key throws and is turned into null, so the default template
                // stays.
                scrollBarTemplate = FindResource(resourceKey) as ControlTemplate;
            }
            catch (ResourceReferenceKeyNotFoundException)
            {
                scrollBarTemplate = null;
            }

            if (scrollBar != null
                && scrollBarTemplate != null)
            {
                scrollBar.Template = scrollBarTemplate;
            }
        }

        /// <summary>
        /// An empty or null ParameterName means no mapping. Example: an existing mapping "X" paired
        /// with an empty name is removed, while no existing mapping paired with "Y" adds the update
        /// model.
        /// </summary>
        public void ApplyResultTo(ITestSuiteParameterSet parameterSet)
        {
            if (parameterSet == null)
            {
                throw new ArgumentNullException("parameterSet");
            }

            foreach (var updateModel in _viewModel.EffectiveMappings)
            {
                var mapping =
                    parameterSet.GetMappingFor(
                        updateModel.TargetElementId,
                        updateModel.TargetPropertyName);

                // If we didn't map it, is it new?
                if (mapping == null)
                {
                    // If new, add it.
                    if (!string.IsNullOrEmpty(updateModel.ParameterName))
                    {
                        // The update model object itself is added to the set.
                        parameterSet.Mappings.Add(updateModel);
                    }
                }
                else if (!string.IsNullOrEmpty(updateModel.ParameterName))
                {
                    // Update the mapping.
                    mapping.ParameterName = updateModel.ParameterName;
                }
                else
                {
                    // Remove the mapping.
                    parameterSet.Mappings.Remove(mapping);
                }
            }
        }
    }
}
