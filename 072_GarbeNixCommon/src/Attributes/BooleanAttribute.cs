/*
 * Base attribute holding one boolean, set once by a derived constructor.
 */
using System;

namespace GarbeNix.Common.Attributes
{
	[Serializable]
	public abstract class BooleanAttribute : Attribute
	{
		protected BooleanAttribute(bool value)
		{
			Value = value;
		}

		public bool Value { get; private set; }
	}
}
