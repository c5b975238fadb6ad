/*
 * Holds a column header's name and position index as a serializable pair, set through either
 * constructor or the properties.
 */
using DocumentFormat.OpenXml;
using System;
using System.Threading.Tasks;

namespace GarbeNix.TaskFactory.Components.Sources.Excel
{
    [Serializable]
    public class ExcelHeader
    {
        public ExcelHeader()
        { }

        public ExcelHeader(String name, Int32 index)
        {
            Name = name;
            Index = index;
        }

        public String Name { get; set; }

        public Int32 Index { get; set; }
    }
}
