/*
 * Lines for diffing, read by index; each line must be IComparable.
 */
using System;

namespace GarbeNix.Common.Text.Differencing
{
	public interface IDiffList
	{
		int Count();
		ITextLine GetByIndex(int index);
	}

	public interface ITextLine : IComparable
	{
		string Line { get; }
	}
}
