/*
 * Where a field differs: main entry, sub-entry count, sub-entry, or sub-entry order.
 */
namespace Garvibex.SchemaEngine.Enumerations
{
    public enum FieldDifferenceType
    {
        None,
        MainEntry,
        SubEntryCount,
        SubEntry,
        SubEntryOrder
    }
}
