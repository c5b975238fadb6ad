using System;
using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.LegiTest.Core.Options
{
	/// <summary>
	/// Represents an item that can be picked (via a dialog of some kind) as a possible 
	/// value for some option.
	/// </summary>
	[SuppressMessage( "Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Pickable", Justification = "Correct" )]
	public class PickableItem
	{
		public PickableItem( string itemText, object item )
			: this( itemText, String.Empty, item )
		{
		}

		/// <summary>
		/// Item and itemText are required; itemSubtext may be null or empty.
		/// </summary>
		public PickableItem( string itemText, string itemSubtext, object item )
		{
			if ( item == null )
			{
				throw new ArgumentNullException( "item" );
			}

			// An empty itemText is reported as ArgumentNullException, not ArgumentException.
			if ( String.IsNullOrEmpty( itemText ) )
			{
				throw new ArgumentNullException( "itemText" );
			}

			ItemText = itemText;
			ItemSubtext = itemSubtext;
			Item = item;
		}

		public string ItemText { get; private set; }
		public string ItemSubtext { get; private set; }
		public object Item { get; private set; }
	}
}
