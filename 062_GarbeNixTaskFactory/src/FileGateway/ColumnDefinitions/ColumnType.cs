/*
 * Data types a file column can be declared as, from Boolean through DateTime.
 */
namespace GarbeNix.TaskFactory.FileGateway.ColumnDefinitions
{
    public enum ColumnType
    {
        Boolean,
        Byte,
        Decimal,
        Double,
        Int32,
        Int64,
        Int16,
        Single,
        String,
        DateTime
    }
}
