/*
 * Builds two-item tuples with the type arguments inferred from the items passed in.
 */
namespace InputCaching
{
    internal static class TupleFactory
    {
        public static GarbeNix.TaskFactory.Components.Tuple<T1, T2> CreateTuple<T1, T2>(T1 item1, T2 item2)
        {
            return new GarbeNix.TaskFactory.Components.Tuple<T1, T2>(item1, item2);
        }
    }
}
