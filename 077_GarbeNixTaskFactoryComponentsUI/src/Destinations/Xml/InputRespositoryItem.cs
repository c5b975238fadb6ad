/*
 * Pairs an input ID string with a lookup-edit repository item as two plain settable properties.
 */
using DevExpress.XtraEditors.Repository;


namespace GarbeNix.TaskFactory.Components.UI.Destinations.Xml
{
    class InputRespositoryItem
    {
        public string InputId
        {
            get;
            set;
        }

        public RepositoryItemLookUpEdit RepositoryItem
        {
            get;
            set;
        }
    }
}
