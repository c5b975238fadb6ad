/*
 * Connects the SSIS designer to the pack-data editor. Initialize stores the component metadata and
 * service provider, and Edit later hands them, with the package connections and variables, to a
 * modal WPF form and returns its dialog result. Delete, Help and New do nothing.
 */
using System;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Pipeline.Design;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.Components.UI.Transforms.PackData.ViewModels;
using GarbeNix.TaskFactory.Components.UI.Transforms.PackData.Views;

namespace GarbeNix.TaskFactory.Components.UI.Transforms.PackData
{
	public class PackDataTransformUI : IDtsComponentUI
	{
		private IDTSComponentMetaData100 _metaData;
		private IServiceProvider _serviceProvider;

		public void Delete(IWin32Window parentWindow)
		{

		}

		public bool Edit(IWin32Window parentWindow, Variables variables, Connections connections)
		{
			// Initialize must run before Edit, because the form receives whatever the two fields
			// hold at this point.
			var view = new PackDataTransformForm(connections, variables, _metaData, _serviceProvider);

			var result = view.ShowDialog();
			return result.Value;
		}

		public void Help(IWin32Window parentWindow)
		{
			
		}

		public void Initialize(IDTSComponentMetaData100 dtsComponentMetadata, System.IServiceProvider serviceProvider)
		{
			_metaData = dtsComponentMetadata;
			_serviceProvider = serviceProvider;
		}

		public void New(IWin32Window parentWindow)
		{
			
		}
	}
}
