using System.Diagnostics.CodeAnalysis;
using System.Windows.Forms;
using GarbeNix.CarbonFramework.UI.Properties;
using GarbeNix.Common.Helper;
using GarbeNix.UI.Wizard;

namespace GarbeNix.CarbonFramework.UI
{
	partial class NewCompareScenario
	{
		class ProviderEntryItem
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

		/// <summary>
		/// Exposes the resulting comparison manifest.
		/// </summary>
		public ComparisonManifest Manifest { get; private set; }

		private static string ValidationResultToDisplayText(Common.Wrappers.IValidationResult validationResult)
		{
			var builder = new System.Text.StringBuilder();
			builder.AppendLine(Strings.NewCompareScenario_The_following_configuration_errors_must_be_resolved_before_continuing_).AppendLine();

			validationResult.ValidationErrorMessages.Each(x => builder.AppendLine(x));

			return builder.ToString();
		}
	}
}
