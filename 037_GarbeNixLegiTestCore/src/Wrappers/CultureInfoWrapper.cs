using System.Globalization;

namespace GarbeNix.LegiTest.Core.Wrappers
{
	/// <summary>
	/// Wrapper for CultureInfo
	/// </summary>
	public class CultureInfoWrapper : ItemWrapper<CultureInfo>
	{
		/// <summary>
		/// Constructor for a culture info wrapper.
		/// </summary>
		/// <exception cref="System.ArgumentNullException">
		/// culture is a null reference (Nothing in Visual Basic). or
		/// text is a null reference (Nothing in Visual Basic).</exception>
		/// <param name="culture">The culture.</param>
		public CultureInfoWrapper(CultureInfo culture)
			: base(culture, culture == null ? null : culture.DisplayName)
		{
		}
	}
}
