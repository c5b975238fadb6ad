/*
 * Modal options dialog for a single template type. The constructor passes the chosen
 * PackDataTransform.TemplateTypeEnum to a new PackTemplateOptionsViewModel, binds it as
 * DataContext, and closes the window when the view model raises RequestClose. The XAML is loaded
 * once through a pack URI naming the versioned UI assembly, and icon load failures are ignored.
 */
using System;
using System.Windows;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using GarbeNix.TaskFactory.Components.Transforms.PackData;
using GarbeNix.TaskFactory.Components.UI.TFClasses;
using GarbeNix.TaskFactory.Components.UI.Transforms.PackData.Messages;
using GarbeNix.TaskFactory.Components.UI.Transforms.PackData.ViewModels;

namespace GarbeNix.TaskFactory.Components.UI.Transforms.PackData.Views
{
	/// <summary>
	/// Interaction logic for PackTemplateOptionsForm.xaml
	/// </summary>
	public partial class PackTemplateOptionsForm : BaseWindow
	{
		public PackTemplateOptionsForm(PackDataTransform.TemplateTypeEnum type)
		{
			InitComponent();
			var viewModel = new PackTemplateOptionsViewModel(type);
			viewModel.RequestClose += Close;
			this.DataContext = viewModel;

			try
			{
				Icon = ControlsHelper.GetIconFromResources("GarbeNix.TaskFactory.Components.UI.Resources.PackColumns.ico");
			}
			catch (Exception ex)
			{
				//Its okay if icon doesn't work
			}
		}

		private void InitComponent()
		{
			if (_contentLoaded)
				return;

			// The flag is set before loading, so a repeated call returns early instead of loading
			// the XAML twice.
			_contentLoaded = true;
			var resourceLocator = new Uri("/GarbeNix.TaskFactory.Components" + ControlsHelper.GetVersionNumber() + ".UI;component/transforms/packdata/views/packtemplateoptionsform.xaml", UriKind.Relative);
			Application.LoadComponent(this, resourceLocator);
		}
	}
}
