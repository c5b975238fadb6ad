namespace Garvibex.SchemaEngine.Interfaces
{
	public interface IServerScopeEntry
	{
	}
}
