namespace GarbeNix.LegiTest.Contracts.Core
{
	/// <summary>
	/// Represents a base for an exact parameter based value for an assertion.
	/// </summary>
	public interface ITestAssertValue
	{
		/// <summary>
		/// The owning test assertion.
		/// </summary>
		ITestAssertion AssociatedAssertion { get; }

		/// <summary>
		/// The name of the value used for some contextual information. 
		/// </summary>
		string DescriptiveName { get; }

		/// <summary>
		/// A string representation of the type of value that this instance has.
		/// </summary>
		string TypeName { get; }
	}
}
