/*
 * Event data for an item that has been added, giving the item through the base type and the index
 * it now occupies.
 */
namespace GarbeNix.Common.Collections.Generic
{
    public class AddedEventArgs<TItem> : ItemEventArgs<TItem>
    {
        private int _index;

        public AddedEventArgs(TItem item, int index)
            : base(item)
        {
            Index = index;
        }

        public int Index
        {
            get { return _index; }
            private set { _index = value; }
        }
    }
}
