/*
 * Field-only attribute that carries a plural text as its description, one per field, not
 * inherited.
 */
using System;
using System.ComponentModel;

namespace GarbeNix.Common.Attributes
{
	[AttributeUsage(AttributeTargets.Field, AllowMultiple = false, Inherited = false)]
	public sealed class PluralAttribute : DescriptionAttribute
	{
		public PluralAttribute(string description) : base(description)
		{ }
	}
}
