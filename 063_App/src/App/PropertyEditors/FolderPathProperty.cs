/*
 * Defines a string property whose value is a folder path. It is edited with a folder-browse editor
 * and, when checkExists is true, is rejected unless that directory exists.
 */
using System;
using System.Globalization;
using System.IO;
using GarbeNix.UI.PropertyGrid;

namespace App.PropertyEditors
{
	internal class FolderPathProperty : ValidatedPropertyStoreItem<string>
	{
		private readonly bool _checkExists;

		public FolderPathProperty(string propertyName, string displayName, string value, string defaultValue, string description, string category, Action<string> saveValue, Action<string> saveDirtyValue, bool checkExists) 
			: base(propertyName, displayName, value, defaultValue, description, category, saveValue, saveDirtyValue)
		{
			_checkExists = checkExists;
		}

		public override Type OverrideEditorType
		{
			get { return typeof (FolderBrowseEditor); }
		}

		protected override bool ValidateValue(string value, out string errorMessage)
		{
			// Directory.Exists is false for null, empty or invalid paths and for paths naming a
			// file, so all of these fail when checking is on.
			if (_checkExists && !Directory.Exists(value))
			{
				errorMessage = string.Format(CultureInfo.CurrentCulture, ValidationMessages.ValidatableFolderProperty_ValueMustBeExistingPath,
					DisplayName);
				return false;
			}

			errorMessage = string.Empty;
			return true;
		}
	}
}
