using System;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using GarbeNix.LegiTest.Core.Helper;

namespace GarbeNix.LegiTest.Core.Wrappers
{
	/// <summary>
	/// Class for TypeItem.
	/// </summary>
	public class TypeItem : ObservableItemWrapper<System.Type>
	{
		/// <summary>Backing field for the IsChecked property.</summary>
		private bool _isChecked;
		/// <summary>Camel humps</summary>
		private string camelHumps;

		/// <summary>
		/// Initializes a new instance of the <see cref="TypeItem"/> class.
		/// </summary>
		/// <param name="type">The type.</param>
		/// <exception cref="System.ArgumentNullException">type is a null reference (Nothing in Visual Basic).</exception>
		public TypeItem(Type type)
			: base(type, GetText(type), GetDescription(type))
		{
			// Runs after the base constructor, so Text already holds the full name; the camel
			// humps are not refreshed if Text changes later.
			ApplyCamelHumps(this);
		}

		private static string GetText(Type type)
		{
			// These checks run inside the base constructor call, before the base could check the
			// type for null.
			if (type == null)
			{
				throw new ArgumentNullException("type");
			}
			return type.FullName;
		}

		private static string GetDescription(Type type)
		{
			if (type == null)
			{
				throw new ArgumentNullException("type");
			}

			var assembly = type.Assembly;
			// Removing "." plus the simple name leaves the namespace; for System.String this gives
			// System. A type with no namespace keeps its full name unchanged.
			var namespaceName = type.FullName.Replace("." + type.Name, string.Empty);
			var assemblyName = assembly.GetName();
			return string.Format(CultureInfo.CurrentCulture, Properties.Strings.TypeItem_GetDescription_TypeItemDescriptionFormat, namespaceName, assemblyName.Name, assemblyName.Version);
		}

		private static void ApplyCamelHumps(TypeItem item)
		{
			if (item == null)
			{
				return;
			}
			item.camelHumps = item.Text.GetCamelHumps();
		}

		/// <summary>
		/// Gets or sets a value indicating whether this <see cref="TypeItem" /> is checked.
		/// </summary>
		/// <value><c>true</c> if checked; otherwise, <c>false</c>.</value>
		public bool IsChecked
		{
			get
			{
				return this._isChecked;
			}

			set
			{
				if (this._isChecked == value)
				{
					return;
				}
				this._isChecked = value;
				this.RaisePropertyChanged("IsChecked");
			}
		}

		/// <summary>
		/// Determines whether this type's camel humps or text matches the specified value.
		/// </summary>
		/// <param name="value">The value.</param>
		/// <returns>
		///   <c>true</c> if the specified value matches; otherwise, <c>false</c>.
		/// </returns>
		public bool Matches(string value)
		{
			// An empty or null filter matches nothing rather than everything.
			if (string.IsNullOrEmpty(value))
			{
				return false;
			}

			// ReSharper disable once StringIndexOfIsCultureSpecific.1
			return this.camelHumps.IndexOf(value, StringComparison.OrdinalIgnoreCase) >= 0
				|| this.Text.IndexOf(value, StringComparison.OrdinalIgnoreCase) >= 0;
		}
	}
}
