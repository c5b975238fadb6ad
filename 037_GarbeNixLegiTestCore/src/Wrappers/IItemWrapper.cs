/*
 * A wrapper that pairs an item with editable text and a description.
 */
namespace GarbeNix.LegiTest.Core.Wrappers
{
    public interface IItemWrapper<T>
    {
        T Item { get; set; }

        string Text { get; set; }

        string Description { get; set; }
    }
}
