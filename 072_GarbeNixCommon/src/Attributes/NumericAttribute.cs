using System;

namespace GarbeNix.Common.Attributes
{
	/// <summary>
	/// Abstract attribute that contains an integer.
	/// </summary>
	public abstract class NumericAttribute : Attribute
	{
		/// <summary>
		/// Number cannot change after construction.
		/// </summary>
		protected NumericAttribute(int number)
		{
			Number = number;
		}

		public int Number { get; private set; }
	}
}
