/*
 * Modal dialog for delimited template options. It loads its XAML once from the versioned UI
 * assembly, binds a new PackDelimitedControlViewModel, and closes when that view model raises
 * RequestClose. Failures while loading the icon are ignored.
 */
using System;
using System.Windows;
using GalaSoft.MvvmLight.Messaging;
using GarbeNix.TaskFactory.Components.UI.TFClasses;
using GarbeNix.TaskFactory.Components.UI.Transforms.PackData.Messages;
using GarbeNix.TaskFactory.Components.UI.Transforms.PackData.ViewModels;

namespace GarbeNix.TaskFactory.Components.UI.Transforms.PackData.Views
{
	/// <summary>
	/// Interaction logic for PackDelimitedControl.xaml
	/// </summary>
	public partial class PackDelimitedControl : BaseWindow
	{
		public PackDelimitedControl()
		{
			InitComponent();
			var viewModel = new PackDelimitedControlViewModel();
			viewModel.RequestClose += Close;
			this.DataContext = viewModel;

			try
			{
				Icon = ControlsHelper.GetIconFromResources("GarbeNix.TaskFactory.Components.UI.Resources.PackColumns.ico");
			}
			catch (Exception ex)
			{
				//You're fine
			}
		}

		private void InitComponent()
		{
			if (_contentLoaded)
				return;

			_contentLoaded = true;
			// The XAML resource is named packdelimitedcontrolview.xaml, not after this class, and
			// the path must match the compiled page.
			var resourceLocator = new Uri("/GarbeNix.TaskFactory.Components" + ControlsHelper.GetVersionNumber() + ".UI;component/transforms/packdata/views/packdelimitedcontrolview.xaml", UriKind.Relative);
			Application.LoadComponent(this, resourceLocator);
		}
	}
}
