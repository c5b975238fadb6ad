/*
 * Declares expected-exception settings: an observable list of exception types and whether derived
 * types also match.
 */
using System;
using System.Collections.ObjectModel;
using GarbeNix.Common.Serialization;

namespace GarbeNix.LegiTest.Contracts.Core
{
	public interface ITestElementErrorConfiguration : IXElementSerializable
	{
		ObservableCollection<Type> ExpectedExceptionTypes { get; }
		bool IncludeDerivedTypes { get; set; }
	}
}
