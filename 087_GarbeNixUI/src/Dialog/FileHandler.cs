/*
 * Shows folder, open and save dialogs, trying the Windows API Code Pack common dialog first and
 * using the classic Windows Forms dialog only when the common dialog throws before its ShowDialog
 * returns. Each overload taking an IWin32Window turns the owner into a handle, or IntPtr.Zero when
 * it is null, and forwards to the handle overload that does the work. Results come back as a bool
 * plus an out value, and a cancel gives false. Filter strings use the Windows Forms
 * "Description|pattern" syntax: the classic dialogs take them as given, and GetFileDialogFilters
 * converts them for the common dialogs. The owner handle reaches only the common dialogs, because
 * each fallback calls ShowDialog with no owner.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Windows.Forms;
using Microsoft.WindowsAPICodePack.Dialogs;
using GarbeNix.UI.Properties;

namespace GarbeNix.UI.Dialog
{
	public static class FileHandler
	{
		/// <summary>
		/// Passes IntPtr.Zero for a null owner, which makes the handle overload show the dialog
		/// without an owner.
		/// </summary>
		public static bool GetFolder(out string folderName, string description, string @default, IWin32Window owner)
		{
			return GetFolder(out folderName, description, @default, owner != null ? owner.Handle : IntPtr.Zero);
		}

		/// <summary>
		/// Returns true with the chosen folder, or false with an empty string on cancel or an empty
		/// selection; description is shown only by the FolderBrowserDialog fallback.
		/// </summary>
		[SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes",
			Justification = "Intended to trap any error opening the file.")]
		public static bool GetFolder(out string folderName, string description, string @default, IntPtr ownerHandle)
		{
			// Set only after ShowDialog returns, so it stays false when creating, configuring or
			// showing the common dialog throws, and that selects the fallback below.
			bool isCommonDialogWorked = false;

			try
			{
				using(var ofd = new CommonOpenFileDialog())
				{
					ofd.AddToMostRecentlyUsedList = false;
					ofd.EnsurePathExists = true;
					ofd.IsFolderPicker = true;
					ofd.Multiselect = false;

					// A null or empty default leaves the dialog at its own starting directory.
					if(!string.IsNullOrEmpty(@default))
						ofd.InitialDirectory = @default;

					CommonFileDialogResult dialogResult = ownerHandle == IntPtr.Zero ? ofd.ShowDialog() : ofd.ShowDialog(ownerHandle);
					isCommonDialogWorked = true;

					// An OK with an empty FileName is treated like a cancel.
					if(dialogResult == CommonFileDialogResult.Ok && !string.IsNullOrEmpty(ofd.FileName))
						folderName = ofd.FileName;
					else
						return FalseAndSetFolderNameToEmpty(out folderName);
				}
			}
			catch(Exception)
			{
				// Assigning here keeps the out parameter definitely assigned on the path that
				// reaches the return just below.
				folderName = string.Empty;
			}

			// Cancels already returned inside the using, so here the flag means the common dialog
			// was shown and a folder accepted.
			if(isCommonDialogWorked) return true;

			using(var fileDialog = new FolderBrowserDialog())
			{
				fileDialog.Description = description;

				if(!string.IsNullOrEmpty(@default))
					fileDialog.SelectedPath = @default;

				// Only OK counts; any other result clears folderName and returns false.
				if(fileDialog.ShowDialog() == DialogResult.OK)
				{
					folderName = fileDialog.SelectedPath;
					return true;
				}
				folderName = string.Empty;
				return false;
			}
		}

		/// <summary>
		/// Defaults both existence checks to true.
		/// </summary>
		public static bool GetOpenFileName(out string fileName, [Localizable(false)] string extension, String filter, string title, string initialFolder, IWin32Window owner)
		{
			return GetOpenFileName(out fileName, extension, filter, title, initialFolder, true, true, owner);
		}

		public static bool GetOpenFileName(out string fileName, string extension, String filter, string title, string initialFolder, bool isEnsureFileExists, bool isEnsurePathExists, IWin32Window owner)
		{
			return GetOpenFileName(out fileName, extension, filter, title, initialFolder, isEnsureFileExists, isEnsurePathExists, owner != null ? owner.Handle : IntPtr.Zero);
		}

		/// <summary>
		/// The extension only sets DefaultExt on the classic fallback, and the filter is converted
		/// for the common dialog but passed unchanged to the fallback.
		/// </summary>
		[SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes",
			Justification = "Intended to trap any error opening the file.")]
		public static bool GetOpenFileName(out string fileName, string extension, String filter, string title, string initialFolder, bool isEnsureFileExists, bool isEnsurePathExists, IntPtr ownerHandle)
		{
			bool isCommonDialogWorked = false;

			try
			{
				using(var ofd = new CommonOpenFileDialog())
				{
					ofd.EnsureFileExists = isEnsureFileExists;
					ofd.EnsurePathExists = isEnsurePathExists;
					ofd.Multiselect = false;
					ofd.Title = title;

					if(!string.IsNullOrEmpty(initialFolder))
						ofd.InitialDirectory = initialFolder;

					// GetFileDialogFilters always yields at least one filter, so the common dialog
					// never opens without one.
					foreach(CommonFileDialogFilter filterArrage in GetFileDialogFilters(filter))
						ofd.Filters.Add(filterArrage);

					CommonFileDialogResult dialogResult = ownerHandle == IntPtr.Zero ? ofd.ShowDialog() : ofd.ShowDialog(ownerHandle);
					isCommonDialogWorked = true;

					if(dialogResult == CommonFileDialogResult.Ok && !string.IsNullOrEmpty(ofd.FileName))
						fileName = ofd.FileName;
					else
						return FalseAndSetFileNameToNull(out fileName);
				}
			}
			catch(Exception)
			{
				fileName = null;
			}

			if(isCommonDialogWorked) return true;

			using(var ofd = new OpenFileDialog())
			{
				ofd.CheckFileExists = isEnsureFileExists;
				ofd.CheckPathExists = isEnsurePathExists;
				ofd.DefaultExt = extension;
				ofd.Multiselect = false;
				ofd.ShowReadOnly = true;
				ofd.Filter = filter;
				ofd.Title = title;

				if(!string.IsNullOrEmpty(initialFolder))
					ofd.InitialDirectory = initialFolder;

				DialogResult result = ofd.ShowDialog();

				// Yes or OK with a non-empty name is accepted; otherwise the method returns false
				// and fileName keeps the null set in the catch.
				if(!string.IsNullOrEmpty(ofd.FileName) &&
					(result == DialogResult.Yes || result == DialogResult.OK))
				{
					fileName = ofd.FileName;
					return true;
				}
				return false;
			}
		}

		/// <summary>
		/// Multi-select variant; the file and the path are always required to exist.
		/// </summary>
		public static bool GetOpenFileNames(out IEnumerable<string> fileNames, string extension, String filter, string title, string initialFolder, IWin32Window owner)
		{
			return GetOpenFileNames(out fileNames, extension, filter, title, initialFolder, owner != null ? owner.Handle : IntPtr.Zero);
		}

		[SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes",
			Justification = "Intended to trap any error opening the file.")]
		public static bool GetOpenFileNames(out IEnumerable<string> fileNames, string extension, String filter, string title, string initialFolder, IntPtr ownerHandle)
		{
			bool isCommonDialogWorked = false;

			try
			{
				using(var ofd = new CommonOpenFileDialog())
				{
					ofd.EnsureFileExists = true;
					ofd.EnsurePathExists = true;
					ofd.Multiselect = true;
					ofd.Title = title;

					if(!string.IsNullOrEmpty(initialFolder))
						ofd.InitialDirectory = initialFolder;

					foreach(CommonFileDialogFilter filterArrage in GetFileDialogFilters(filter))
						ofd.Filters.Add(filterArrage);

					CommonFileDialogResult dialogResult = ownerHandle == IntPtr.Zero ? ofd.ShowDialog() : ofd.ShowDialog(ownerHandle);
					isCommonDialogWorked = true;

					// ToList takes a copy of the names before the dialog is disposed at the end of
					// the using.
					if(dialogResult == CommonFileDialogResult.Ok && ofd.FileNames != null && ofd.FileNames.Any())
						fileNames = ofd.FileNames.ToList();
					else
						return FalseAndSetFileNamesToNewEmptyList(out fileNames);
				}
			}
			catch(Exception)
			{
				// An empty list rather than null, the same value the cancel path gives.
				fileNames = new List<string>();
			}

			if(isCommonDialogWorked) return true;

			using(var ofd = new OpenFileDialog())
			{
				ofd.CheckFileExists = true;
				ofd.CheckPathExists = true;
				ofd.DefaultExt = extension;
				ofd.Multiselect = true;
				ofd.ShowReadOnly = true;
				ofd.Filter = filter;
				ofd.Title = title;

				if(!string.IsNullOrEmpty(initialFolder))
					ofd.InitialDirectory = initialFolder;

				DialogResult result = ofd.ShowDialog();

				if(ofd.FileNames != null && ofd.FileNames.Any() &&
					(result == DialogResult.Yes || result == DialogResult.OK))
				{
					fileNames = ofd.FileNames.ToList();
					return true;
				}

				// fileNames still holds the empty list assigned in the catch.
				return false;
			}
		}

		/// <summary>
		/// Defaults isPathMustExist to true.
		/// </summary>
		public static bool GetSaveFileName(out string fileName, string extension, String filter, string title, string @default, string initialFolder, IWin32Window owner)
		{
			return GetSaveFileName(out fileName, extension, filter, title, @default, initialFolder, true, owner);
		}

		public static bool GetSaveFileName(out string fileName, string extension, String filter, string title, string @default, string initialFolder, bool isPathMustExist, IWin32Window owner)
		{
			return GetSaveFileName(out fileName, extension, filter, title, @default, initialFolder, isPathMustExist, owner != null ? owner.Handle : IntPtr.Zero);
		}

		[SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes",
		Justification = "Intended to trap any error opening the file.")]
		public static bool GetSaveFileName(out string fileName, string extension, String filter, string title, 
			string @default, string initialFolder, bool isPathMustExist, IntPtr ownerHandle)
		{
			bool isCommonDialogWorked = false;
			try
			{
				using(var sfd = new CommonSaveFileDialog())
				{
					sfd.EnsurePathExists = isPathMustExist;

					// Reduces a pattern to a bare extension, e.g. "*.txt" becomes ".txt"; since
					// the parameter itself is changed, a fallback reached after this point gets
					// ".txt" as well.
					if(!string.IsNullOrEmpty(extension) && extension.StartsWith("*.", StringComparison.Ordinal))
						extension = extension.Substring(1);

					sfd.DefaultExtension = extension;
					sfd.OverwritePrompt = true;
					sfd.Title = title;
					sfd.EnsureValidNames = true;
					sfd.DefaultFileName = @default;

					if(!string.IsNullOrEmpty(initialFolder))
						sfd.InitialDirectory = initialFolder;

					foreach(CommonFileDialogFilter filterArrage in GetFileDialogFilters(filter))
						sfd.Filters.Add(filterArrage);

					CommonFileDialogResult dialogResult = ownerHandle == IntPtr.Zero ? sfd.ShowDialog() : sfd.ShowDialog(ownerHandle);
					isCommonDialogWorked = true;

					sfd.DefaultExtension = null;

					if(dialogResult == CommonFileDialogResult.Ok && !string.IsNullOrEmpty(sfd.FileName))
						fileName = sfd.FileName;
					else
						return FalseAndSetFileNameToNull(out fileName);
				}
			}
			catch(Exception)
			{
				fileName = null;
			}

			if(isCommonDialogWorked) return true;

			using(var sfd = new SaveFileDialog())
			{
				sfd.CheckPathExists = isPathMustExist;
				sfd.AddExtension = true;
				sfd.DefaultExt = extension;
				sfd.Filter = filter;
				sfd.OverwritePrompt = true;
				sfd.ShowHelp = false;
				sfd.Title = title;
				sfd.ValidateNames = true;
				sfd.FileName = @default;

				if(!string.IsNullOrEmpty(initialFolder))
					sfd.InitialDirectory = initialFolder;

				// Only Cancel gives false; any other result accepts sfd.FileName.
				if(sfd.ShowDialog() == DialogResult.Cancel)
					return false;

				fileName = sfd.FileName;
				return true;
			}
		}

		/// <summary>
		/// Turns "Text files (*.txt)|*.txt|All files (*.*)|*.*" into two filters, ("Text files",
		/// "*.txt") and ("All files", "*.*"); a null, empty or pipe-free string yields a single
		/// all-files "*.*" filter.
		/// </summary>
		private static IEnumerable<CommonFileDialogFilter> GetFileDialogFilters(string filter)
		{
			var filters = new List<CommonFileDialogFilter>();

			if(string.IsNullOrEmpty(filter))
			{
				filters.Add(new CommonFileDialogFilter(Strings.AllFiles, "*.*"));
			}
			else
			{
				var filterInfos = filter.Split('|');

				if(filterInfos.Length < 2)
				{
					filters.Add(new CommonFileDialogFilter(Strings.AllFiles, "*.*"));
				}
				else
				{
					// Steps in pairs and only while a pattern follows its description, so in
					// "A|*.a|B" the trailing "B" is dropped.
					for(int infoCounter = 0; infoCounter + 1 < filterInfos.Length; infoCounter += 2)
					{
						string title = filterInfos[infoCounter];
						string filterString = filterInfos[infoCounter + 1];

						if(title != null)
						{
							// remove the description from inside the paranthesis since this will replace the
							// filter text that we will be providing. For example, if we have the filter
							// "SSIS Packages (*.dtsx)" we will only keep "SSIS Packages"
							var firstLeftParenthesis = title.IndexOf("(", StringComparison.OrdinalIgnoreCase);

							if(firstLeftParenthesis > -1)
								title = title.Remove(firstLeftParenthesis).Trim();
						}

						filters.Add(new CommonFileDialogFilter(title, filterString));
					}
				}
			}

			return filters;
		}

		/// <summary>
		/// These helpers let the common-dialog branches assign the out value and return false in
		/// one statement.
		/// </summary>
		private static bool FalseAndSetFileNamesToNewEmptyList(out IEnumerable<string> fileNames)
		{
			fileNames = new List<string>();
			return false;
		}

		private static bool FalseAndSetFileNameToNull(out string fileName)
		{
			fileName = null;
			return false;
		}

		private static bool FalseAndSetFolderNameToEmpty(out string folderName)
		{
			folderName = string.Empty;
			return false;
		}
	}
}
