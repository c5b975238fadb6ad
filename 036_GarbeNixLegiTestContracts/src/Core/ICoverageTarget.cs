using System;
using GarbeNix.Common.Serialization;

namespace GarbeNix.LegiTest.Contracts.Core
{
	/// <summary>
	/// Targets info coverage potential on a method or a uri.
	/// </summary>
	public interface ICoverageTarget : IXElementSerializable
	{
		/// <summary>
		/// Gets or sets the id of the point of entry for this measurement.
		/// </summary>
		Guid ContextId { get; set; }

		/// <summary>
		/// Gets or sets the path where the measurement needs to occur.
		/// </summary>
		string Path { get; set; }

		/// <summary>
		/// Gets or sets the name of the call.
		/// </summary>
		string Name { get; set; }

		/// <summary>
		/// Returns an equivalent instance of this target that should not reference the same object.
		/// </summary>
		ICoverageTarget Clone();
	}
}
