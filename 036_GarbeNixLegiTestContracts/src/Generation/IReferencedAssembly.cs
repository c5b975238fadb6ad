/*
 * Declares an assembly reference by name, full name, version and location.
 */
using System;

namespace GarbeNix.LegiTest.Contracts.Generation
{
	public interface IReferencedAssembly
	{
		string Name { get; }
		string FullName { get; }
		Version Version { get; }
		string Location { get; }
	}
}
