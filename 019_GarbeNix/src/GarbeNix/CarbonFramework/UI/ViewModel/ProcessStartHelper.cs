using System;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using GarbeNix.UI.Dialog;
using UIStrings = GarbeNix.UI.Properties.Strings;

namespace GarbeNix.CarbonFramework.UI.ViewModel
{
	/// <summary>
	/// Opens a document or folder with the program the system associates with it; a failure is
	/// shown through the dialog provider instead of being thrown.
	/// </summary>
	internal static class ProcessStartHelper
	{
		public static void StartProcess(string fileName, IDialogProvider dialogProvider)
		{
			try
			{
				Process.Start(fileName);
			}
			catch (Exception ex) when (ex is Win32Exception || ex is FileNotFoundException || ex is InvalidOperationException)
			{
				dialogProvider.ShowError(UIStrings.ProcessStartHelper_Could_not_open_document,
					UIStrings.ProcessStartHelper_The_system_could_not_open_the_following_document + Environment.NewLine + fileName + Environment.NewLine + ex.Message);
			}
		}
	}
}
