/*
 * Defines a string property for a property grid whose value is a file path. It is edited with a
 * file-browse editor whose dialog gets an all-files filter. When the existence check is on,
 * validation rejects the value unless a file exists at that path.
 */
using System;
using System.Globalization;
using System.IO;
using System.Windows.Forms;
using GarbeNix.UI.PropertyGrid;
using Telerik.WinControls.UI;

namespace App.PropertyEditors
{
	internal class FilePathProperty : ValidatedPropertyStoreItem<string>
	{
		private readonly bool _checkExists;

		/// <summary>
		/// Passes checkExists as true, so paths to missing files fail validation by default.
		/// </summary>
		public FilePathProperty(string propertyName, string displayName, string value, string defaultValue, string description, string category, Action<string> saveValue, Action<string> saveDirtyValue) : this(propertyName, displayName, value, defaultValue, description, category, saveValue, saveDirtyValue, true) { }

		public FilePathProperty(string propertyName, string displayName, string value, string defaultValue, string description, string category, Action<string> saveValue, Action<string> saveDirtyValue, bool checkExists) 
			: base(propertyName, displayName, value, defaultValue, description, category, saveValue, saveDirtyValue)
		{
			_checkExists = checkExists;
		}

		public override Type OverrideEditorType
		{
			get { return typeof (FileBrowseEditor); }
		}

		public override void InitializeEditor(IValueEditor editor)
		{
			var fileEditor = editor as FileBrowseEditor;
			// Any other editor is left unchanged, and so is a file editor whose dialog is null.
			if (fileEditor == null)
				return;

			var dialog = fileEditor.FileDialog;
			if (dialog != null)
			{
				dialog.Filter = ValidationMessages.Global_AllFilesFilter;
			}
		}

		protected override bool ValidateValue(string value, out string errorMessage)
		{
			// File.Exists is false for null, empty or invalid paths and for directories, so all of
			// these fail when checking is on.
			if (_checkExists && !File.Exists(value))
			{
				errorMessage = string.Format(CultureInfo.CurrentCulture, ValidationMessages.ValidatableFolderProperty_ValueMustBeExistingFile,
					DisplayName);
				return false;
			}

			errorMessage = string.Empty;
			return true;
		}
	}
}
