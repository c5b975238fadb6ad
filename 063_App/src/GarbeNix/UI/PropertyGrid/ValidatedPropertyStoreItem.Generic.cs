/*
 * Wraps a property-grid entry for a value of type T. Parse turns the untyped Value into T.
 * IsDirty, the save callbacks and validation all read that parsed value. Validation parses the
 * candidate first, then hands it to the derived ValidateValue, so subclasses only check typed
 * values.
 */
using System;
using System.Globalization;
using App.PropertyEditors;

namespace GarbeNix.UI.PropertyGrid
{
	public abstract class ValidatedPropertyStoreItem<T> : ValidatedPropertyStoreItem
	{
		private readonly T defaultValue;
		/// <summary>
		/// Snapshot of the value given at construction; IsDirty compares against it, and nothing in
		/// this class updates it after a save.
		/// </summary>
		private readonly T previousValue;

		protected ValidatedPropertyStoreItem(
			string propertyName,
			string displayName,
			T value,
			T defaultValue,
			string description,
			string category,
			Action<T> saveValue,
			Action<T> saveDirtyValue)
			: base(typeof(T), propertyName, displayName, value, description, category)
		{
			if (saveValue == null)
				throw new ArgumentNullException("saveValue");

			if (saveDirtyValue == null)
				throw new ArgumentNullException("saveDirtyValue");

			this.defaultValue = defaultValue;
			SaveTypedDirtyValue = saveDirtyValue;
			SaveTypedValue = saveValue;
			this.previousValue = value;
			// Default parser under the current culture, e.g. "12" becomes 12 for int; subclasses
			// may replace it through the protected setter.
			Parse = rawValue => (T)Convert.ChangeType(rawValue, typeof(T), CultureInfo.CurrentCulture);
		}

		public override bool IsDirty
		{
			// Re-parses Value on every call; static Equals treats two nulls as equal.
			get { return !Equals(previousValue, TypedValue); }
		}

		public sealed override Action ResetValueToDefault
		{
			get { return () => Value = defaultValue; }
		}

		public sealed override Action SaveDirtyValue
		{
			// The value is read when the action runs, not when the property is fetched.
			get { return () => SaveTypedDirtyValue(TypedValue); }
		}

		public sealed override Action SaveValue
		{
			get { return () => SaveTypedValue(TypedValue); }
		}

		protected Func<object, T> Parse { get; set; }

		/// <summary>
		/// Callback for saving a dirty value visible to the user.
		/// </summary>
		protected Action<T> SaveTypedDirtyValue { get; set; }

		/// <summary>
		/// Callback for saving a non-dirty value visible to the user.
		/// </summary>
		protected Action<T> SaveTypedValue { get; set; }

		/// <summary>
		/// Gets the current value in the displayed grid.
		/// </summary>
		protected virtual T TypedValue
		{
			get { return Parse(Value); }
		}

		public sealed override bool Validate(object newValue, out string errorMessage)
		{
			try
			{
				return ValidateValue(Parse(newValue), out errorMessage);
			}
			catch (Exception ex)
			{
				// Only conversion failures become an error message, e.g. "abc" for int; other
				// exceptions propagate.
				if (!(ex is InvalidCastException || ex is FormatException || ex is OverflowException))
					throw;

				errorMessage = string.Format(
					CultureInfo.CurrentCulture,
					ValidationMessages.ValidatedPropertyStoreItem_CouldNotInterpretValue,
					newValue,
					typeof(T).Name);
				return false;
			}
		}

		protected abstract bool ValidateValue(T value, out string errorMessage);
	}
}
