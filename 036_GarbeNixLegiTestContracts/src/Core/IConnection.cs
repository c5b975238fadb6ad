/*
 * Describes a data connection as a provider invariant name plus connection string.
 */
namespace GarbeNix.LegiTest.Contracts.Core
{
	public interface IConnection
	{
		string ProviderInvariantName { get; }
		string ConnectionString { get; }
	}
}
