namespace Garvibex.SchemaEngine.Interfaces
{
	public interface IAttachableScopeEntry
	{
	}
}
