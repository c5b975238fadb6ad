using System;
using GarbeNix.Common.Helper;

namespace GarbeNix.LegiTest.Core.Wrappers
{
	/// <summary>
	/// Wrapper for enum items, take a enum value and wrap its type then extract the custom 
	/// attribute description as the type (if available).
	/// </summary>
	public class EnumItemWrapper : ItemWrapper<Enum>
	{
		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="item">The item.</param>
		/// <param name="text">The text.</param>
		/// <exception cref="System.ArgumentNullException">item is a null reference (Nothing in Visual Basic). or text is a null reference (Nothing in Visual Basic).</exception>
		public EnumItemWrapper(Enum item, string text)
			: base(item, text)
		{
		}

		/// <summary>
		/// EnumItemWrapper
		/// </summary>
		/// <param name="item">The item.</param>
		/// <param name="text">Text description of the item.</param>
		/// <param name="description">Description.</param>
		public EnumItemWrapper(Enum item, string text, string description)
			: base(item, text, description)
		{
		}

		/// <summary>
		/// Creates a wrapped description for the specified enumeration value.
		/// </summary>
		/// <param name="item">The item.</param>
		/// <param name="description">Description of this enumeration value.</param>
		/// <returns>The new EnumItemWrapper</returns>
		/// <exception cref="System.ArgumentNullException"><paramref name="item"/> is a null reference (Nothing in Visual Basic).</exception>
		public static EnumItemWrapper Create(Enum item, string description)
		{
			// Checked here because GetDescription and ToString run before the base constructor
			// could reject a null item.
			if (item == null)
			{
				throw new ArgumentNullException("item");
			}

			// A missing or blank description falls back to the enum name, such as Red for a colour
			// value, which keeps the base text check from failing.
			string itemDescription = item.GetDescription();
			return new EnumItemWrapper(item, string.IsNullOrWhiteSpace(itemDescription) ? item.ToString() : itemDescription, description);
		}
	}
}
