using System;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.LegiTest.DataComparison.Validation;

namespace GarbeNix.LegiTest.Core.Wrappers
{
	/// <summary>
	/// Wrapper class for ValidationColumnBase to display in the test editor.
	/// </summary>
	public class ValidationColumnItemWrapper : ItemWrapper<ValidationColumnBase>
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="ValidationColumnItemWrapper"/> class.
		/// </summary>
		/// <param name="item">The item.</param>
		/// <param name="text">The text.</param>
		/// <exception cref="System.ArgumentNullException">item is a null reference (Nothing in Visual Basic). or text is a null reference (Nothing in Visual Basic).</exception>
		public ValidationColumnItemWrapper(ValidationColumnBase item, string text)
			: base(item, string.IsNullOrWhiteSpace(text) ? Strings.ValidationColumnItemWrapper_ValidationColumnItemWrapper_Unnamed_Column : text)
		{
		}

		/// <summary>
		/// Gets the index of the column.
		/// </summary>
		/// <value>The index of the column.</value>
		public int ColumnIndex
		{
			get
			{
				return this.Item.ColumnIndex;
			}
		}

		/// <summary>
		/// Gets the name of the column.
		/// </summary>
		/// <value>The name of the column.</value>
		public string ColumnName
		{
			get
			{
				return this.Text;
			}
		}

		/// <summary>
		/// Gets the type of the comparison.
		/// </summary>
		/// <value>Comparison Type</value>
		public string ComparisonTypeString
		{
			get
			{
				return this.Item.ComparisonType.GetEnumValueFriendlyName();
			}
		}

		/// <summary>
		/// Gets the value compared against.
		/// </summary>
		/// <value>Compared value.</value>
		public string ComparisonValue
		{
			get
			{
				// Throws if ComparableValue is null.
				return this.Item.ComparableValue.ToString();
			}
		}

		/// <summary>
		/// Data associated with this comparer; used by specific validators.
		/// </summary>
		public string ComparerData
		{
			get
			{
				return this.Item.ComparerData;
			}
		}

		/// <summary>
		/// Gets the type of the validation column.
		/// </summary>
		/// <value>The type of the validation column.</value>
		public Type ValidationColumnType
		{
			get
			{
				// This is the runtime type, so a subclass of AggregatedValidationColumn would not
				// count as aggregated below.
				return this.Item.GetType();
			}
		}

		/// <summary>
		/// Gets a value indicating whether this validation column is aggregated.
		/// </summary>
		/// <value><c>true</c> if this column is aggregated; otherwise, <c>false</c>.</value>
		public bool IsAggregated
		{
			get
			{
				// Exact type match only, not an is check.
				return this.ValidationColumnType == typeof(AggregatedValidationColumn);
			}
		}
	}
}
