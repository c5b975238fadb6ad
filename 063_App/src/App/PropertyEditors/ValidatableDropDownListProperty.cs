/*
 * Drop-down properties show TValue items by their ToString text and map the chosen text back to
 * the typed value when saving. The abstract base rebuilds a text-to-value dictionary from
 * GetValues before editing, before validating and on each save. The lookup therefore follows
 * whatever GetValues returns at that moment. The enumerable subclass supplies a fixed list of
 * values.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using GarbeNix.Common.Helper;
using GarbeNix.UI.PropertyGrid;
using Telerik.WinControls;
using Telerik.WinControls.UI;

namespace App.PropertyEditors
{
	internal class EnumerableDropDownListProperty<TValue> : ValidatableDropDownListProperty<TValue>
	{
		private readonly List<TValue> _itemList;

		public EnumerableDropDownListProperty(string propertyName, string displayName, IEnumerable<TValue> values, TValue selectedValue, TValue defaultValue, string description, string category, Action<TValue> saveValue, Action<TValue> saveDirtyValue) : base(propertyName, displayName, selectedValue, defaultValue, description, category, saveValue, saveDirtyValue)
		{
			// Copying the sequence once means later changes to the source do not change the
			// choices.
			_itemList = new List<TValue>(values);
		}

		protected override IEnumerable<TValue> GetValues()
		{
			return _itemList;
		}
	}

	internal abstract class ValidatableDropDownListProperty<TValue> : ValidatedPropertyStoreItem
	{
		private readonly TValue _defaultValue;
		private readonly string _entireValue;
		private readonly Dictionary<string, TValue> _itemList;
		private readonly Action<TValue> _saveDirtyValue;
		private readonly Action<TValue> _saveValue;

		protected abstract IEnumerable<TValue> GetValues();

		protected ValidatableDropDownListProperty(string propertyName, string displayName, TValue selectedValue, TValue defaultValue, string description, string category, Action<TValue> saveValue, Action<TValue> saveDirtyValue)
			: base(typeof (string), propertyName, displayName, selectedValue.ToString(), description, category)
		{
			_defaultValue = defaultValue;
			_itemList = new Dictionary<string, TValue>();
			_entireValue = selectedValue.ToString();

			if (saveValue == null)
				throw new ArgumentNullException("saveValue");
			if (saveDirtyValue == null)
				throw new ArgumentNullException("saveDirtyValue");

			_saveValue = saveValue;
			_saveDirtyValue = saveDirtyValue;
		}

		public override bool IsDirty
		{
			// The comparison ignores case, so a value that differs from the starting text only in
			// letter case counts as not dirty.
			get { return !string.Equals(Value.ToString(), _entireValue, StringComparison.OrdinalIgnoreCase); }
		}

		public override Type OverrideEditorType
		{
			get { return typeof (BaseDropDownListEditor); }
		}

		public sealed override Action ResetValueToDefault
		{
			get { return () => Value = _defaultValue; }
		}

		public override Action SaveDirtyValue
		{
			get
			{
				return () =>
				{
					// The dictionary is rebuilt before the lookup. Indexing throws
					// KeyNotFoundException if the text of Value matches none of the current
					// values.
					SeedItemList();
					_saveDirtyValue(_itemList[Value.ToString()]);
				};
			}
		}

		public override Action SaveValue
		{
			get
			{
				return () =>
				{
					SeedItemList();
					_saveValue(_itemList[Value.ToString()]);
				};
			}
		}

		public override void InitializeEditor(IValueEditor editor)
		{
			SeedItemList();

			var dropDownListEditor = editor as BaseDropDownListEditor;
			if (dropDownListEditor == null)
				return;

			var element = dropDownListEditor.EditorElement as BaseDropDownListEditorElement;
			if (element == null)
				return;

			element.DropDownStyle = RadDropDownStyle.DropDownList;
			element.Items.Clear();
			element.Items.AddRange(_itemList.Keys);
			element.SelectedIndex = element.Items.IndexOf(Value.ToString());
		}

		public override bool Validate(object newValue, out string errorMessage)
		{
			SeedItemList();
			// A null value fails, and so does text that matches no key exactly, since the
			// dictionary compares keys case-sensitively. The error message names the value and the
			// type of TValue.
			bool result = (newValue != null) && _itemList.ContainsKey(newValue.ToString());
			errorMessage = result ? string.Empty : string.Format(CultureInfo.CurrentCulture, ValidationMessages.ValidatableDropDownListProperty_CouldNotInterpretValue, newValue, typeof (TValue).Name);

			return result;
		}

		private void SeedItemList()
		{
			_itemList.Clear();
			// Dictionary.Add throws ArgumentException when two values share the same ToString
			// text, so GetValues must yield values whose texts are distinct.
			GetValues().Each(x => _itemList.Add(x.ToString(), x));
		}
	}
}
