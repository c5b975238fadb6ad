namespace Garvibex.SchemaEngine
{
    /// <summary>
    /// Code analysis categories named in SuppressMessage attributes.
    /// </summary>
    internal static class Categories
    {
        public const string Reliability = "Microsoft.Reliability";
    }
}
