using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Security;
using System.Security.Cryptography;

using GarbeNix.Common.Helper;
using GarbeNix.Common.Options;
using GarbeNix.UI.PropertyGrid;
using GarbeNix.UI.Sql;

namespace App.PropertyEditors {
	/// <summary>
	/// Visitor pattern implementation to visit options and convert them into <see cref="ValidatedPropertyStoreItem"/> objects.
	/// </summary>
	internal class OptionPropertyStoreBuilder : IOptionVisitor, IEnumerable<ValidatedPropertyStoreItem> {
		/// <summary>
		/// The name of the group with which to flag the properties.
		/// </summary>
		private readonly string _groupName;
		/// <summary>
		/// A collection of the a store items.
		/// </summary>
		private readonly List<ValidatedPropertyStoreItem> _items = new List<ValidatedPropertyStoreItem>();

		// We need to keep this around so that we can do composites.
		private readonly IntPtr _owner;

		/// <summary>
		/// Initializes a new instance of the <see cref="OptionPropertyStoreBuilder"/> class.
		/// </summary>
		/// <param name="groupName"></param>
		/// <param name="owner"></param>
		public OptionPropertyStoreBuilder(string groupName, IntPtr owner) {
			// Every item created by this builder is tagged with the same group name. Nothing
			// removes duplicates, so visiting an option twice adds two entries.
			_groupName = groupName;
			_owner = owner;
		}

		/// <summary>Gets the enumerator</summary>
		/// <returns>Gets the enumerator.</returns>
		public IEnumerator<ValidatedPropertyStoreItem> GetEnumerator() {
			// Items come out in the order the options were visited. That order is the order the
			// grid receives them.
			return _items.GetEnumerator();
		}

		#region IEnumerable Members
		/// <summary>Gets the enumerator</summary>
		/// <returns>Gets the enumerator.</returns>
		IEnumerator IEnumerable.GetEnumerator() {
			return GetEnumerator();
		}

		#endregion

		#region IOptionVisitor Members
		/// <summary>
		/// Visits a <see cref="BoolOption"/> instance.
		/// </summary>
		/// <param name="option">Option to visit.</param>
		public void Visit(BoolOption option) {

			// The null check runs before anything is added, so a failed visit leaves the collected
			// items unchanged.
			if(option == null) {
				throw new ArgumentNullException("option");
			}
			// Each item gets two setters. The first writes the committed Value and the second
			// writes the pending DirtyValue. The other visits follow the same pattern. Bool,
			// colour, font and list values get no range or pattern rule.
			_items.Add(new PermissivePropertyStoreItem<bool>(option.ElementName, option.Title, option.Value, option.DefaultValue, option.Description, _groupName,
				x => option.Value = x,
				x => option.DirtyValue = x));
		}

		/// <summary>
		/// Visits a <see cref="ColorOption"/> instance.
		/// </summary>
		/// <param name="option">Option to visit.</param>
		public void Visit(ColorOption option) {

			if(option == null) {
				throw new ArgumentNullException("option");
			}
			_items.Add(new PermissivePropertyStoreItem<Color>(option.ElementName, option.Title, option.Value, option.DefaultValue, option.Description, _groupName,
				x => option.Value = x,
				x => option.DirtyValue = x));
		}

		/// <summary>
		/// Visits a <see cref="DecimalOption"/> instance.
		/// </summary>
		/// <param name="option">Option to visit.</param>
		public void Visit(DecimalOption option) {

			if(option == null) {
				throw new ArgumentNullException("option");
			}
			// The option's MinValue and MaxValue go to the numeric item as its bounds. The float,
			// double and integer visits pass theirs the same way.
			_items.Add(new ValidatedNumericPropertyStoreItem<decimal>(option.ElementName, option.Title, option.Value, option.DefaultValue, option.Description, _groupName,
				x => option.Value = x,
				x => option.DirtyValue = x,
				option.MinValue,
				option.MaxValue));
		}

		/// <summary>
		/// Visits a <see cref="DoubleOption"/> instance.
		/// </summary>
		/// <param name="option">Option to visit.</param>
		public void Visit(DoubleOption option) {

			if(option == null) {
				throw new ArgumentNullException("option");
			}
			_items.Add(new ValidatedNumericPropertyStoreItem<double>(option.ElementName, option.Title, option.Value, option.DefaultValue, option.Description, _groupName,
				x => option.Value = x,
				x => option.DirtyValue = x,
				option.MinValue,
				option.MaxValue));
		}

		/// <summary>
		/// Visits a <see cref="DropDownListOption{Item}"/> instance.
		/// </summary>
		/// <typeparam name="Item">Type of the items to populate the <see cref="DropDownListOption{Item}"/> instance.</typeparam>
		/// <param name="option">Option to visit.</param>
		public void Visit<Item>(DropDownListOption<Item> option) {

			if(option == null) {
				throw new ArgumentNullException("option");
			}
			// The option's Values collection supplies the choices. The current and default values
			// are passed separately from it.
			_items.Add(new EnumerableDropDownListProperty<Item>(option.ElementName, option.Title, option.Values, option.Value, option.DefaultValue, option.Description, _groupName,
				x => option.Value = x,
				x => option.DirtyValue = x));
		}
		/// <summary>
		/// Visits a <see cref="DynamicListOption{Item}"/> instance.
		/// </summary>
		/// <typeparam name="Item">Type of the items to populate the <see cref="DynamicListOption{Item}"/> instance.</typeparam>
		/// <param name="option">Option to visit.</param>
		public void Visit<Item>(DynamicListOption<Item> option) {

			if(option == null) {
				throw new ArgumentNullException("option");
			}
			// As with the drop-down, Values supplies the selectable entries and Value holds the
			// current selection.
			_items.Add(new SelectionProperty<Item>(option.ElementName, option.Title, option.Values, option.Value, option.DefaultValue, option.Description, _groupName,
				x => option.Value = x,
				x => option.DirtyValue = x));
		}
		/// <summary>
		/// Visits a <see cref="EnumOption{T}"/> instance.
		/// </summary>
		/// <typeparam name="T">Enumeration type.</typeparam>
		/// <param name="option">Option to visit.</param>
		public void Visit<T>(EnumOption<T> option) where T : struct {

			if(option == null) {
				throw new ArgumentNullException("option");
			}

			// The struct constraint matches EnumOption<T>, so only value types reach the enum
			// item.
			_items.Add(new EnumPropertyStoreItem<T>(option.ElementName, option.Title, option.Value, option.DefaultValue, option.Description, _groupName,
				x => option.Value = x,
				x => option.DirtyValue = x));
		}
		/// <summary>
		/// Visits a <see cref="FileOption"/> instance.
		/// </summary>
		/// <param name="option">Option to visit.</param>
		public void Visit(FileOption option) {

			if(option == null) {
				throw new ArgumentNullException("option");
			}
			// CheckExists is forwarded unchanged, so the file item decides whether the path must
			// exist. The folder visit does the same.
			_items.Add(new FilePathProperty(option.ElementName, option.Title, option.Value, option.DefaultValue, option.Description, _groupName,
				x => option.Value = x,
				x => option.DirtyValue = x,
				option.CheckExists));
		}

		/// <summary>
		/// Visits a <see cref="FloatOption"/> instance.
		/// </summary>
		/// <param name="option">Option to visit.</param>
		public void Visit(FloatOption option) {

			if(option == null) {
				throw new ArgumentNullException("option");
			}
			_items.Add(new ValidatedNumericPropertyStoreItem<float>(option.ElementName, option.Title, option.Value, option.DefaultValue, option.Description, _groupName,
				x => option.Value = x,
				x => option.DirtyValue = x,
				option.MinValue,
				option.MaxValue));
		}

		/// <summary>
		/// Visits a <see cref="FolderOption"/> instance.
		/// </summary>
		/// <param name="option">Option to visit.</param>
		public void Visit(FolderOption option) {

			if(option == null) {
				throw new ArgumentNullException("option");
			}
			_items.Add(new FolderPathProperty(option.ElementName, option.Title, option.Value, option.DefaultValue, option.Description, _groupName,
				x => option.Value = x,
				x => option.DirtyValue = x,
				option.CheckExists));
		}

		/// <summary>
		/// Visits a <see cref="FontOption"/> instance.
		/// </summary>
		/// <param name="option">Option to visit.</param>
		public void Visit(FontOption option) {

			if(option == null) {
				throw new ArgumentNullException("option");
			}
			_items.Add(new PermissivePropertyStoreItem<Font>(option.ElementName, option.Title, option.Value, option.DefaultValue, option.Description, _groupName,
				x => option.Value = x,
				x => option.DirtyValue = x));
		}

		/// <summary>
		/// Visits a <see cref="Int16Option"/> instance.
		/// </summary>
		/// <param name="option">Option to visit.</param>
		public void Visit(Int16Option option) {

			if(option == null) {
				throw new ArgumentNullException("option");
			}
			_items.Add(new ValidatedNumericPropertyStoreItem<short>(option.ElementName, option.Title, option.Value, option.DefaultValue, option.Description, _groupName,
				x => option.Value = x,
				x => option.DirtyValue = x,
				option.MinValue,
				option.MaxValue));
		}

		/// <summary>
		/// Visits a <see cref="Int32Option"/> instance.
		/// </summary>
		/// <param name="option">Option to visit.</param>
		public void Visit(Int32Option option) {

			if(option == null) {
				throw new ArgumentNullException("option");
			}
			_items.Add(new ValidatedNumericPropertyStoreItem<int>(option.ElementName, option.Title, option.Value, option.DefaultValue, option.Description, _groupName,
				x => option.Value = x,
				x => option.DirtyValue = x,
				option.MinValue,
				option.MaxValue));
		}

		/// <summary>
		/// Visits a <see cref="Int64Option"/> instance.
		/// </summary>
		/// <param name="option">Option to visit.</param>
		public void Visit(Int64Option option) {

			if(option == null) {
				throw new ArgumentNullException("option");
			}
			_items.Add(new ValidatedNumericPropertyStoreItem<long>(option.ElementName, option.Title, option.Value, option.DefaultValue, option.Description, _groupName,
				x => option.Value = x,
				x => option.DirtyValue = x,
				option.MinValue,
				option.MaxValue));
		}

		/// <summary>
		/// Visits a <see cref="ListOption{Item}"/> instance.
		/// </summary>
		/// <typeparam name="Item">Type of the items contained in the <see cref="List{T}"/> instance.</typeparam>
		/// <param name="option">Option to visit.</param>
		public void Visit<Item>(ListOption<Item> option) {

			if(option == null) {
				throw new ArgumentNullException("option");
			}
			_items.Add(new PermissivePropertyStoreItem<List<Item>>(option.ElementName, option.Title, option.Value, option.DefaultValue, option.Description, _groupName,
				x => option.Value = x,
				x => option.DirtyValue = x));
		}

		/// <summary>
		/// Visits a <see cref="RegexStringOption"/> instance.
		/// </summary>
		/// <param name="option">Option to visit.</param>
		public void Visit(RegexStringOption option) {

			if(option == null) {
				throw new ArgumentNullException("option");
			}
			// The option's Pattern is handed to the string item as its validation rule.
			_items.Add(new ValidatedStringPropertyStoreItem(option.ElementName, option.Title, option.Value, option.DefaultValue, option.Description, _groupName,
				x => option.Value = x,
				x => option.DirtyValue = x,
				option.Pattern));
		}

		/// <summary>
		/// Visits a <see cref="StringOption"/> instance.
		/// </summary>
		/// <param name="option">Option to visit.</param>
		public void Visit(StringOption option) {

			if(option == null) {
				throw new ArgumentNullException("option");
			}
			// EmptyOrNullAllowed decides the item type. When it is false, the required-string item
			// is used so that an empty entry can be refused.
			if(option.EmptyOrNullAllowed) {
				_items.Add(new ValidatedStringPropertyStoreItem(option.ElementName, option.Title, option.Value, option.DefaultValue, option.Description, _groupName,
					x => option.Value = x,
					x => option.DirtyValue = x));
			} else {
				_items.Add(new RequiredStringPropertyStoreItem(option.ElementName, option.Title, option.Value, option.DefaultValue, option.Description, _groupName,
					x => option.Value = x,
					x => option.DirtyValue = x));
			}
		}

		/// <summary>
		/// Visits a <see cref="SecureStringOption"/> instance.
		/// </summary>
		/// <param name="option">Option to visit.</param>
		public void Visit(SecureStringOption option) {

			if(option == null) {
				throw new ArgumentNullException("option");
			}
			// The grid edits plain text, so both the current and default values are converted to
			// ordinary strings. Every commit or pending edit then builds a new SecureString
			// through RetainSecureString.
			_items.Add(new PasswordPropertyStoreItem(option.ElementName, option.Title,
				option.Value.ConvertToInsecureString(), option.DefaultValue.ConvertToInsecureString(), option.Description, _groupName,
				x => option.Value = RetainSecureString(x),
				x => option.DirtyValue = RetainSecureString(x)));
		}

		/// <summary>
		/// Visits a <see cref="ConnectionStringOption"/> instance.
		/// </summary>
		/// <param name="option">Option to visit.</param>
		public void Visit(ConnectionStringOption option) {

			if(option == null) {
				throw new ArgumentNullException("option");
			}
			// The default database name and server mode go to the connection-string item along
			// with the usual values and setters.
			_items.Add(new ConnectionStringProperty(option.ElementName, option.Title, option.Value, option.DefaultValue, option.Description, _groupName,
				x => option.Value = x,
				x => option.DirtyValue = x,
				option.DefaultDatabaseName, option.ServerMode));
		}

		/// <summary>
		/// Visits a <see cref="ComposedOption{T}"/> instance.
		/// </summary>
		/// <typeparam name="T">Type of the value contained in the <see cref="ComposedOption{T}"/> instance.</typeparam>
		/// <param name="option">Option to visit.</param>
		public void Visit<T>(ComposedOption<T> option) {

			if(option == null) {
				throw new ArgumentNullException("option");
			}
			// Only composite items get the owner handle kept from the constructor. They also get
			// the option's own editor callback and display-text callback.
			_items.Add(new ComposedPropertyStoreItem<T>(option.ElementName, option.Title, option.Value, option.DefaultValue, option.Description, _groupName,
				x => option.Value = x,
				x => option.DirtyValue = x,
				option.ShowEditor, option.GetShownValue, _owner));
		}
		#endregion
		/// <summary>
		/// Turns the plain text string into a secure string.  The returned string must be disposed.
		/// </summary>
		/// <param name="pass">The string parameter indicates the actual value to be secured.</param>
		/// <returns>Returns a SecureString.</returns>
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "The caller must manage and dispose of the secure string.")]
		static SecureString RetainSecureString(string pass) {
			// Starts as null so the catch block can tell whether the SecureString was created
			// before the failure.
			SecureString secStringPass = null;
			// If AppendChar throws partway, the half-filled SecureString is disposed before
			// rethrowing, so no partial copy of the password is left. A null pass throws in the
			// foreach and takes the same path. An empty pass returns an empty SecureString.
			try {
				secStringPass = new SecureString();
				foreach(char c in pass) {
					secStringPass.AppendChar(c);
				}
			} catch {
				if(secStringPass != null) {
					secStringPass.Dispose();
				}
				throw;
			}
			// Ownership passes to the caller. Here the caller is the option's Value or DirtyValue
			// setter, so the option ends up holding this instance.
			return secStringPass;
		}
	}
}
