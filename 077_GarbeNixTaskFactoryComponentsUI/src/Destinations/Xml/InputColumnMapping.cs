/*
 * Holds a parent ID, a child ID and a mapping list from the mapping surface wrapper as settable
 * properties, with no validation.
 */
using ZENMEFEN.TaskFactory.DimensionMerge;

namespace GarbeNix.TaskFactory.Components.UI.Destinations.Xml
{
    class InputColumnMapping
    {
        public string ParentID
        {
            get;
            set;
        }

        public string ChildID
        {
            get;
            set;
        }

        public DtsMappingSurfaceControlWrapper.MappingList MappingsList
        {
            get;
            set;
        }
    }
}
