/*
 * Stores Guid options as text in the hyphenated "D" form (8-4-4-4-12 hex digits); ShowEditor
 * throws NotSupportedException unless a subclass overrides it.
 */
using System;
using System.Globalization;
using GarbeNix.Common.Options;

namespace GarbeNix.LegiTest.Core.Options
{
	public class GuidOptionEditor : IComposedOptionEditor<Guid>
	{ 
		public string Serialize( Guid value )
		{
			return value.ToString( "D", CultureInfo.InvariantCulture );
		}

		public Guid Deserialize( string value )
		{
			return new Guid( value );
		}

		public virtual ComposedEditorResult<Guid> ShowEditor( Guid value, IntPtr owner )
		{
			throw new NotSupportedException();
		}

		public virtual string GetShownValue( Guid value )
		{
			return value.ToString();
		}
	}
}
