// Stand-in for Actipro's ActiproSoftware.Text.Utility ordering helpers (Ordering, OrderPlacement, IOrderable,
// IKeyedObject): services name the keyed services they must come before or after.
using System.Collections.Generic;

namespace ActiproSoftware.Text.Utility
{
    public enum OrderPlacement
    {
        Before,
        After
    }

    public interface IKeyedObject
    {
        string Key { get; }
    }

    public interface IOrderable : IKeyedObject
    {
        IEnumerable<Ordering> Orderings { get; }
    }

    public class Ordering
    {
        public Ordering(string key, OrderPlacement placement)
        {
            Key = key;
            Placement = placement;
        }

        public string Key { get; private set; }
        public OrderPlacement Placement { get; private set; }
    }
}
