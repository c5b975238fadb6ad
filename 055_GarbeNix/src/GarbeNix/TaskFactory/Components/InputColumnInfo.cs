/*
 * Carries one input column's name, SSIS data type, length, precision and scale as a mutable
 * record. The constructor fills every property, and all of them stay settable afterwards.
 */
namespace GarbeNix.TaskFactory.Components 
{
    public class InputColumnInfo
    {
        public InputColumnInfo(
            string name,
            Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType dataType,
            int length,
            int precision,
            int scale)
        {
            Name = name;
            DataType = dataType;
            Length = length;
            Precision = precision;
            Scale = scale;
        }

        public string Name { get; set; }
        public Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType DataType { get; set; }
        public int Length { get; set; }
        public int Precision { get; set; }
        public int Scale { get; set; }
    }
}
