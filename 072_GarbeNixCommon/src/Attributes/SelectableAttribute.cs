/*
 * Field-only attribute that marks a field with a boolean, held in the base Value.
 */
using System;

namespace GarbeNix.Common.Attributes
{
	[AttributeUsage(AttributeTargets.Field, AllowMultiple = false, Inherited = false)]
	public sealed class SelectableAttribute : BooleanAttribute
	{
		public SelectableAttribute(bool value) : base(value)
		{ }
	}
}
