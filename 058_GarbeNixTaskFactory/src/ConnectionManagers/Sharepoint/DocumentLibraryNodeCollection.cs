/*
 * Holds a flat list of nodes and serves as their hierarchical enumerable. The first collection a
 * node is added to through Add becomes the Source that node uses for its parent and child lookups.
 */
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using System.Web.UI;
using GarbeNix.Common.Rest;

namespace GarbeNix.TaskFactory.ConnectionManagers.Sharepoint
{
    public class DocumentLibraryNodeCollection : List<DocumentLibraryNode>, IHierarchicalEnumerable
    {
        public IHierarchyData GetHierarchyData(object enumeratedItem)
        {
            return enumeratedItem as IHierarchyData;
        }

        /// <summary>
        /// This hides List.Add, so it runs only when called through this type; calls through a List
        /// or IList reference skip setting Source.
        /// </summary>
        public new void Add(DocumentLibraryNode item)
        {
            if (item.Source == null)
            {
                item.Source = this;
            }
            base.Add(item);
        }

        public DocumentLibraryNodeCollection GetRootDocuments()
        {
            DocumentLibraryNodeCollection c = new DocumentLibraryNodeCollection();
            // AddRange bypasses the Add above, so root nodes keep the Source they already had.
            c.AddRange(this.Where(x => x.Level == 0));
            return c;
        }
    }
}
