/*
 * Yields IConnection entries, each pairing a provider invariant name with a connection string.
 */
using System.Collections.Generic;

namespace GarbeNix.LegiTest.Contracts.Core
{
	public interface IConnectionProvider
	{
		IEnumerable<IConnection> ReadConnections();
	}
}
