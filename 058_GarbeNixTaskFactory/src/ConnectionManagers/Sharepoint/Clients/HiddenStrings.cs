namespace A
{
    /// <summary>
    /// The string table the SharePoint 14 clients read their header texts from is hidden and declared
    /// nowhere in the first commit. This compiles and decodes nothing: every lookup gives null.
    /// </summary>
    internal static class cc07b326f18754de09ff6c029026486c9
    {
        internal static string cf42c948d075ff8a0193cc3d03cbf8845(int id)
        {
            return null;
        }
    }
}
