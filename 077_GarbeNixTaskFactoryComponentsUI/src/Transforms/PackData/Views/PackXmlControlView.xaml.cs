/*
 * Modal dialog for XML template options, opened by the pack-data editor when an XML template is
 * requested. It loads its XAML once from the versioned UI assembly, binds a new
 * PackXmlControlViewModel and closes when that view model raises RequestClose. Icon load failures
 * are ignored.
 */
using System;
using System.Windows;
using GarbeNix.TaskFactory.Components.UI.TFClasses;
using GarbeNix.TaskFactory.Components.UI.Transforms.PackData.ViewModels;

namespace GarbeNix.TaskFactory.Components.UI.Transforms.PackData.Views
{
	/// <summary>
	/// Interaction logic for PackXmlControlView.xaml
	/// </summary>
	public partial class PackXmlControlView : BaseWindow
	{
		public PackXmlControlView()
		{
			InitComponent();
			var viewModel = new PackXmlControlViewModel();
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
			var resourceLocator = new Uri("/GarbeNix.TaskFactory.Components" + ControlsHelper.GetVersionNumber() + ".UI;component/transforms/packdata/views/PackXmlControlView.xaml", UriKind.Relative);
			Application.LoadComponent(this, resourceLocator);
		}
	}
}
