namespace GarbeNix.UI
{
    /// <summary>
    /// Section of the content center that a tree node or search request belongs to.
    /// </summary>
    public enum ContentCenterSectionTypes
    {
        Unknown
    }

    /// <summary>
    /// Product that a content center node belongs to.
    /// </summary>
    public enum ProductTypes
    {
        Unknown
    }
}
