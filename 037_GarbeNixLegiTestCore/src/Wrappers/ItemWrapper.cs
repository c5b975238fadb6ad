using System;

namespace GarbeNix.LegiTest.Core.Wrappers
{
	/// <summary>
	/// A base "box" class to wrap a type in so that a text description can be easily included.
	/// </summary>
	/// <typeparam name="T">The type to be wrapped.</typeparam>
	public class ItemWrapper<T> : IItemWrapper<T>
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
		public ItemWrapper(T item, string text)
		{
			// A value type is never null, so this only rejects null references and empty nullable
			// values.
			if (item == null)
			{
				throw new System.ArgumentNullException("item");
			}

			// Whitespace-only text is rejected too, even though the exception reads as a null
			// argument.
			if (string.IsNullOrWhiteSpace(text))
			{
				throw new System.ArgumentNullException("text");
			}

			this.Item = item;
			this.Text = text;
		}

		/// <summary>
		/// Constructor for an item wrapper with a text description.
		/// </summary>
		/// <exception cref="System.ArgumentNullException"><paramref name="item"/> is a null reference (Nothing in Visual Basic). or <paramref name="text"/> is a null reference (Nothing in Visual Basic). or <paramref name="description"/> is a null reference (Nothing in Visual Basic).</exception>
		/// <param name="item">The item.</param>
		/// <param name="text">The text.</param>
		/// <param name="description">A short text describing this wrapped item.</param>
		public ItemWrapper(T item, string text, string description)
			: this(item, text)
		{
			// The text checks run first through the chained constructor, so a bad text is reported
			// before a bad description.
			if (string.IsNullOrWhiteSpace(description))
			{
				throw new System.ArgumentNullException("description");
			}

			// Only this constructor sets a description; the other leaves it null.
			this.Description = description;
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

			// The setters do no checks, so after construction Item, Text or Description can still
			// be set to null or blank.
			set
			{
				this.item = value;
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
				this.text = value;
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
				this.description = value;
			}
		}

		/// <summary>
		/// Returns a <see cref="T:System.String" /> that represents this instance.
		/// </summary>
		/// <returns>
		/// The <see cref="T:System.String" /> containing the value of the text.
		/// </returns>
		public override string ToString()
		{
			// Whitespace-only text shows as an empty string, never null.
			return !string.IsNullOrWhiteSpace(this.Text) ? this.Text : string.Empty;
		}
	}
}
