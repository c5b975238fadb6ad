/*
 * Designer hook for the time zone conversion component. Initialize keeps the component metadata
 * and service provider. Edit then opens a Windows Forms dialog, owned by the designer window, with
 * those values and the package connections and variables.
 */
using System;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Pipeline.Design;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;

namespace GarbeNix.TaskFactory.Components.UI.Transforms.TimezoneConversion
{
	public class TimezoneConversionUI : IDtsComponentUI
	{
		private IDTSComponentMetaData100 metaData;
		private IServiceProvider mServiceProvider;

		public void Delete(IWin32Window parentWindow)
		{
			
		}

		public bool Edit(IWin32Window parentWindow, Variables variables, Connections connections)
		{
			TimezoneConversionForm form = new TimezoneConversionForm(connections, variables, metaData, mServiceProvider);
			
			// Only DialogResult.OK counts as an edit; Cancel or any other result makes Edit return
			// false.
			if (form.ShowDialog(parentWindow) == DialogResult.OK)
				return true;
			else
				return false;
		}

		public void Help(IWin32Window parentWindow)
		{
			
		}

		public void Initialize(IDTSComponentMetaData100 dtsComponentMetadata, System.IServiceProvider serviceProvider)
		{
			metaData = dtsComponentMetadata;
			mServiceProvider = serviceProvider;
		}

		public void New(IWin32Window parentWindow)
		{
			
		}
	}
}
