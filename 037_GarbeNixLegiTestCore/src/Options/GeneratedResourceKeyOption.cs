/*
 * String option whose default value is an empty string. The second constructor also passes on
 * whether empty or null values are allowed.
 */
using GarbeNix.Common.Options;

namespace GarbeNix.LegiTest.Core.Options
{
	public class GeneratedResourceKeyOption : StringOption
	{
		public GeneratedResourceKeyOption(string elementName, string title, string description) : base(elementName, title, description, string.Empty)
		{
		}

		public GeneratedResourceKeyOption(string elementName, string title, string description, bool emptyOrNullAllowed) : base(elementName, title, description, string.Empty, emptyOrNullAllowed)
		{
		}
	}
}
