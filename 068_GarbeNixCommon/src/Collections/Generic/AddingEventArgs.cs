/*
 * Event data for an item about to be added, with a public AllowAdd flag that starts as true and
 * that any handler may change.
 */
namespace GarbeNix.Common.Collections.Generic
{
    public class AddingEventArgs<TItem> : ItemEventArgs<TItem>
    {
        private bool _allowAdd;

        public AddingEventArgs(TItem item)
            : base(item)
        {
            AllowAdd = true;
        }

        public bool AllowAdd
        {
            get { return _allowAdd; }
            set { _allowAdd = value; }
        }
    }
}
