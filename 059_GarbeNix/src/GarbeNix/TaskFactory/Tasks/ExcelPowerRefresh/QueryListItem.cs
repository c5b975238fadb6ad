/*
 * Serializable name and selection pair; the parameterless constructor lets serializers create an
 * instance before setting its properties.
 */
using System;

namespace GarbeNix.TaskFactory.Tasks.ExcelPowerRefresh
{
    [Serializable]
    public class QueryListItem
    {
        public bool IsSelected { get; set; }
        public string Name { get; set; }

        public QueryListItem(string name,bool isSelected)
        {
            Name = name;
            IsSelected = isSelected;
        }
        public QueryListItem()
        {
            
        }
    }
}
