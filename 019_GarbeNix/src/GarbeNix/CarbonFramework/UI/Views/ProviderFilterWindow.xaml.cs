/*
 * Window that hosts the provider filter view model. The two constructors differ only in the
 * delegate that loads the browse root. Each one creates the view model with a fresh token, a
 * dispatcher wrapper, and a dialog provider for this window labelled with the provider name. On
 * the first Loaded event, the window starts forwarding the view model's DialogResult, starts the
 * view model, and then detaches the handler.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.CarbonFramework.UI.ViewModel;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;

namespace GarbeNix.CarbonFramework.UI.Views
{
	/// <summary>
	/// Interaction logic for ProviderFilterWindow.xaml
	/// </summary>
	public partial class ProviderFilterWindow
	{
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "As it should be.")]
        public ProviderFilterWindow(IEnumerable<TypeDescriptor> availableTypeNames, Func<IList<string>, ICarbonObjectRoot> browseRootLoader,
            IFilterProvider existingFilterProvider, string providerName)
	    {
		    this.InitializeComponent();

		    // The same instance serves as both the binding source and the ViewModel property, so
		    // code-behind and bindings see one object.
		    this.DataContext = this.ViewModel = new ProviderFilterWindowViewModel(Guid.NewGuid(), new DispatcherWrapper(this.Dispatcher),
			    ExtendedDialogProviderFactory.ForWpfObject(this, providerName), availableTypeNames, browseRootLoader, existingFilterProvider, providerName);

		    this.Loaded += this.OnLoaded;
	    }

		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "As it should be.")]
		public ProviderFilterWindow(IEnumerable<TypeDescriptor> availableTypeNames, Func<ISet<string>, DynamicCarbonObjectNode> browseRootLoader,
			IFilterProvider existingFilterProvider, string providerName)
		{
			this.InitializeComponent();

			this.DataContext = this.ViewModel = new ProviderFilterWindowViewModel(Guid.NewGuid(), new DispatcherWrapper(this.Dispatcher),
				ExtendedDialogProviderFactory.ForWpfObject(this, providerName), availableTypeNames, browseRootLoader, existingFilterProvider, providerName);

			this.Loaded += this.OnLoaded;
		}

	    public ProviderFilterWindowViewModel ViewModel { get; private set; }

	    private void OnLoaded(object sender, RoutedEventArgs routedEventArgs)
	    {
		    // OK and Cancel on the pages end the dialog through the view model's DialogResult.
		    this.ViewModel.PropertyChanged += (s, e) =>
		    {
			    // Setting Window.DialogResult closes a window shown with ShowDialog, so a
			    // view-model result ends the dialog.
			    if (e.PropertyName == "DialogResult")
			    {
				    this.DialogResult = this.ViewModel.DialogResult;
			    }
		    };

		    // The subscription is made before ViewLoaded, so a DialogResult set during ViewLoaded
		    // still reaches the window.
		    this.ViewModel.ViewLoaded();

		    // Detaching keeps the setup to a single run, even if Loaded fires again, so
		    // PropertyChanged handlers are not stacked.
		    this.Loaded -= this.OnLoaded;
	    }
	}
}
