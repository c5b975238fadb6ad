using System;
using System.Linq;
using System.Windows.Forms;
using GarbeNix.CarbonFramework.UI.Properties;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Options;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.PropertyGrid;

namespace GarbeNix.CarbonFramework.UI
{
	/// <summary>
	/// Chooses a new source for one side of a comparison: a provider compatible with the given
	/// entry, and its creation parameters, which must validate before OK closes the dialog.
	/// </summary>
	public class SourcePicker : Form
	{
		private readonly ComboBox _sourceTypeCombo = new ComboBox { Dock = DockStyle.Top, DropDownStyle = ComboBoxStyle.DropDownList };
		private readonly ValidatingRadPropertyGrid _propertyGrid = new ValidatingRadPropertyGrid { Dock = DockStyle.Fill, Enabled = false };

		public SourcePicker(ICarbonProviderEntry compatibleWith)
		{
			Text = Strings.SourcePicker_Choose_New_Source;
			Width = 520;
			Height = 480;
			StartPosition = FormStartPosition.CenterParent;

			var okButton = new Button { Text = Strings.SourcePicker_OK, Dock = DockStyle.Right };
			var cancelButton = new Button { Text = Strings.SourcePicker_Cancel, Dock = DockStyle.Right, DialogResult = DialogResult.Cancel };
			var buttonPanel = new Panel { Dock = DockStyle.Bottom, Height = 28 };
			buttonPanel.Controls.Add(okButton);
			buttonPanel.Controls.Add(cancelButton);
			Controls.Add(_propertyGrid);
			Controls.Add(_sourceTypeCombo);
			Controls.Add(buttonPanel);
			AcceptButton = okButton;
			CancelButton = cancelButton;

			CarbonProviderSetManager.Initialize();
			(compatibleWith != null ? CarbonProviderSetManager.ProviderEntriesCompatibleWith(compatibleWith) : CarbonProviderSetManager.ProviderEntries)
				.Each(x => _sourceTypeCombo.Items.Add(new ProviderEntryItem(x)));

			_sourceTypeCombo.SelectedIndexChanged += (s, e) => SelectEntry(((ProviderEntryItem)_sourceTypeCombo.SelectedItem).Entry);
			okButton.Click += (s, e) => Accept();

			if (_sourceTypeCombo.Items.Count == 1)
			{
				_sourceTypeCombo.SelectedIndex = 0;
			}
		}

		public IOptionGroup Parameters { get; private set; }

		public ICarbonProviderEntry SelectedEntry { get; private set; }

		private void Accept()
		{
			if (SelectedEntry == null)
			{
				return;
			}

			// As in the comparison wizard: an edit that cannot be ended keeps the dialog open, and
			// the values are saved before the provider validates them.
			if (_propertyGrid.IsEditing)
			{
				_propertyGrid.EndEdit();
			}

			if (_propertyGrid.IsEditing)
			{
				return;
			}

			_propertyGrid.SaveValues();
			var validationResult = SelectedEntry.ValidateEnteredParameters(Parameters);
			if (!validationResult.IsValid)
			{
				var builder = new System.Text.StringBuilder();
				builder.AppendLine(Strings.NewCompareScenario_The_following_configuration_errors_must_be_resolved_before_continuing_).AppendLine();
				validationResult.ValidationErrorMessages.Each(x => builder.AppendLine(x));
				ErrorDialog.Show(Strings.NewCompareScenario_Validation_Error, builder.ToString(), Application.ProductName, this);
				return;
			}

			DialogResult = DialogResult.OK;
		}

		private void SelectEntry(ICarbonProviderEntry entry)
		{
			SelectedEntry = entry;
			Parameters = entry.ExpectedCreationParameters;

			_propertyGrid.SelectedObject = new object();
			_propertyGrid.SelectedObject = new ValidatingPropertyStore(new[] { Parameters }, Handle);
			var group = _propertyGrid.Groups[Parameters.Title];
			if (group != null)
			{
				group.Description = Parameters.Description;
			}

			_propertyGrid.Enabled = true;
		}

		private class ProviderEntryItem
		{
			public ProviderEntryItem(ICarbonProviderEntry entry)
			{
				Entry = entry;
			}

			public ICarbonProviderEntry Entry { get; private set; }

			public override string ToString()
			{
				return Entry.DescriptiveName;
			}
		}
	}
}
