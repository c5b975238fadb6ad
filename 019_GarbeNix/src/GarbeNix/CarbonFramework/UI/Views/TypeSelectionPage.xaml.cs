/*
 * Code-behind for the type selection page. It builds a TypeSelectionPageViewModel from the token,
 * dialog provider, available types and existing filter provider, and sets it as the page's
 * DataContext.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Windows.Controls;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.CarbonFramework.UI.ViewModel;
using GarbeNix.CarbonFramework.UI.WrapperModels;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;
using Telerik.Windows;
using Telerik.Windows.Controls;

namespace GarbeNix.CarbonFramework.UI.Views
{
    /// <summary>
	/// Interaction logic for TypeSelectionPage.xaml
	/// </summary>
	public partial class TypeSelectionPage : UserControl
	{
        public TypeSelectionPage(Guid token, IExtendedDialogProvider dialogProvider, IEnumerable<TypeDescriptor> availableTypeNames,
		    IFilterProvider existingFilterProvider)
		{
			InitializeComponent();
		    // The wrapper uses this control's dispatcher, so the view model can reach the page's
		    // UI thread.
		    var dispatcher = new DispatcherWrapper(Dispatcher);
		    var viewModel = new TypeSelectionPageViewModel(token, dispatcher, dialogProvider, availableTypeNames, existingFilterProvider);
		    DataContext = viewModel;
		}
	}
}
