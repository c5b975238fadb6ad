/*
 * Holds a serializable record of a format ID, a style index and a style string; the constructor
 * stores the formatId argument in StyleId.
 */
namespace GarbeNix.TaskFactory.Components.Destinations.Excel
{
    [System.Serializable]
    public class ExcelStyle
    {
        public ExcelStyle(uint formatId, uint styleIndex, string style)
        {
            this.StyleId = formatId;
            this.StyleIndex = styleIndex;
            this.Style = style;
        }

        public uint StyleId { get; set; }

        public string Style { get; set; }

        public uint StyleIndex { get; set; }
    }
}
