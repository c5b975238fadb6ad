/*
 * Carries a column's name, SSIS data type, length, precision and scale as settable values, all
 * assigned together by the constructor.
 */
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace GarbeNix.TaskFactory.Components
{
    public class InputColumnInfo
    {
        public InputColumnInfo(string name, DataType dataType, int length, int precision, int scale) {
            Name = name;
            DataType = dataType;
            Length = length;
            Precision = precision;
            Scale = scale;
        }


    public string Name { get; set; }
    public DataType DataType { get; set; }
    public int Length { get; set; }
    public int Precision { get; set; }
    public int Scale { get; set; }
    }
}
