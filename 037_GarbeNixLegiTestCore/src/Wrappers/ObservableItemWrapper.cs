using System;
using GalaSoft.MvvmLight;

// ReSharper disable once CheckNamespace
namespace GarbeNix.LegiTest.Core.Wrappers
{
	/// <summary>
	/// A base "box" class to wrap a type in so that a text description can be easily included.
	/// </summary>
	/// <typeparam name="T">The type to be wrapped.</typeparam>
	public class ObservableItemWrapper<T> : ViewModelBase, IItemWrapper<T>
	{
		private T item;
		private string text;
		private string description;

		/// <summary>
		/// Constructor for an item wrapper with no description.
		/// </summary>
		/// <exception cref="System.ArgumentNullException"><paramref name="item"/> is a null reference (Nothing in Visual Basic). or <paramref name="text"/> is a null reference (Nothing in Visual Basic).</exception>
		/// <param name="item">The item.</param>
		/// <param name="text">The text.</param>
		protected ObservableItemWrapper(T item, string text)
		{
			// These checks match ItemWrapper, but the fields are set directly so no change notice
			// is raised while the object is being built.
			if (item == null)
			{
				throw new System.ArgumentNullException("item");
			}

			if (string.IsNullOrWhiteSpace(text))
			{
				throw new System.ArgumentNullException("text");
			}

			this.item = item;
			this.text = text;
		}

		/// <summary>
		/// Constructor for an item wrapper with a text description.
		/// </summary>
		/// <exception cref="System.ArgumentNullException"><paramref name="item"/> is a null reference (Nothing in Visual Basic). or <paramref name="text"/> is a null reference (Nothing in Visual Basic). or <paramref name="description"/> is a null reference (Nothing in Visual Basic).</exception>
		/// <param name="item">The item.</param>
		/// <param name="text">The text.</param>
		/// <param name="description">A short text describing this wrapped item.</param>
		protected ObservableItemWrapper(T item, string text, string description)
			: this(item, text)
		{
			if (string.IsNullOrWhiteSpace(description))
			{
				throw new System.ArgumentNullException("description");
			}

			this.description = description;
		}

		/// <summary>
		/// Gets the item.
		/// </summary>
		/// <value>The item.</value>
		public T Item
		{
			get
			{
				return this.item;
			}

			set
			{
				// object.Equals covers null and value types, so setting the same item raises no
				// change notice.
				if (object.Equals(this.item, value))
				{
					return;
				}

				this.item = value;
				this.RaisePropertyChanged("Item");
			}
		}

		/// <summary>
		/// Gets the text.
		/// </summary>
		/// <value>The text.</value>
		public string Text
		{
			get
			{
				return this.text;
			}

			set
			{
				// String equality here is ordinal and case sensitive; only real changes raise a
				// notice.
				if (this.text == value)
				{
					return;
				}

				this.text = value;
				this.RaisePropertyChanged("Text");
			}
		}

		/// <summary>
		/// Gets the description.
		/// </summary>
		/// <value>The description.</value>
		public string Description
		{
			get
			{
				return this.description;
			}

			set
			{
				// A null description can be set after construction even though the constructor
				// rejects it.
				if (this.description == value)
				{
					return;
				}

				this.description = value;
				this.RaisePropertyChanged("Description");
			}
		}
	}
}
