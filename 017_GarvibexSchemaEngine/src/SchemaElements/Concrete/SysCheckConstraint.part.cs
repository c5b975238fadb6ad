namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
}
