using System;

namespace GarbeNix.LegiTest.Contracts.Core
{
	/// <summary>
	/// Provides mechanism for building elements that can be instantiated in a test.
	/// </summary>
	public interface IElementFactory<out T> : IElementFactory
	{
		/// <summary>
		/// Gets a function that when called builds a new instance of the element.
		/// </summary>
		Func<T> Create { get; }
	}
}
