/*
 * A list item with an indent level, a title and a message.
 */
namespace GarbeNix.UI.Lists
{
    public interface IIndentedItem
    {
        int IndentLevel { get; }
        string Message { get; }
        string Title { get; }
    }
}
