using System.Diagnostics.CodeAnalysis;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Properties;

namespace GarbeNix.LegiTest.Core.Helper
{
	/// <summary>
	/// Extension methods that can be applied to <see cref="ITestResource"/> objects.
	/// </summary>
	public static class TestResourceExtensions
	{
		/// <summary>
		/// Gets the descriptive path for the <see cref="ITestResource"/>
		/// </summary>
		/// <param name="item">This test resource</param>
		/// <returns>The descriptive path to this test resource</returns>
		public static string GetDescriptivePath(this ITestResource item)
		{
			// A null resource yields an empty path instead of throwing, so callers can format the
			// result without checks.
			if (item == null)
			{
				return string.Empty;
			}

			// Without an emitting element, only data-driven values get a label; anything else
			// describes as empty.
			if (item.EmittingElement == null)
			{
				return item.IsDataDrivenElement ? Strings.TestResourceExtensions_GetDescriptivePath_Data_driven_test_value : string.Empty;
			}

			return item.EmittingElement.GetDescriptivePath();
		}
	}
}
