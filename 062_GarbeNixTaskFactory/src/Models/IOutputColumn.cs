using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace GarbeNix.TaskFactory.Models
{
    /// <summary>
    /// An output column as the editors check it: its name and pipeline type settings.
    /// </summary>
    public interface IOutputColumn
    {
        string Name { get; }
        DataType DataType { get; }
        int Length { get; }
        int Precision { get; }
        int Scale { get; }
        int CodePage { get; }
    }
}
