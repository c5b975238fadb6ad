/*
 * Field-only attribute that carries a noun as its description text, at most once per field.
 */
using System;
using System.ComponentModel;

namespace GarbeNix.Common.Attributes
{
	[Serializable]
	[AttributeUsage(AttributeTargets.Field, AllowMultiple = false, Inherited = false)]
	public sealed class NounAttribute : DescriptionAttribute
	{
		public NounAttribute(string description) : base(description)
		{ }
	}
}
