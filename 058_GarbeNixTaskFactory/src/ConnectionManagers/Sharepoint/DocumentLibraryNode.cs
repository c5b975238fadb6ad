/*
 * Represents one document-library item as a node in a flat list and exposes it as ASP.NET
 * hierarchical data. Parent and child links are not stored. GetChildren, GetParent and HasChildren
 * scan the shared Source collection on each call, matching one node's ParentUrl against another
 * node's Url. Source must therefore be set before any of these are used.
 */
using Newtonsoft.Json;
using GarbeNix.Common.Rest;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Threading.Tasks;
using System.Web.UI;


namespace GarbeNix.TaskFactory.ConnectionManagers.Sharepoint
{
    public class DocumentLibraryNode : IHierarchyData, IComparer<DocumentLibraryNode>
    {
        public DocumentLibraryNode()
        { }

        /// <summary>
        /// Orders nodes by Name using the culture-sensitive string.CompareTo and ignores the
        /// instance it is called on; a null Name on x throws.
        /// </summary>
        public int Compare(DocumentLibraryNode x, DocumentLibraryNode y)
        {
            return x.Name.CompareTo(y.Name);
        }

        /// <summary>
        /// The full flat list this node belongs to. The collection's Add sets it on the node's
        /// first insertion and leaves it unchanged on later inserts, so lookups keep searching that
        /// first list.
        /// </summary>
        internal DocumentLibraryNodeCollection Source { get; set; }

        public int Id { get; set; }
        public Guid Guid { get; set; }
        public string Name { get; set; }
        public string Url { get; set; }
        public string ParentUrl { get; set; }
        public string ContentType { get; set; }
        public string FileType { get; set; }
        public int FileSize { get; set; }
        public DateTime Created { get; set; }
        public string CreatedBy { get; set; }
        public DateTime Modified { get; set; }
        public string ModifiedBy { get; set; }
        public string CheckedOutBy { get; set; }
        public string ProcedureUrl { get; set; }
        public int Level { get; set; }

        /// <summary>
        /// Builds a new collection of every Source node whose ParentUrl equals this Url. Those
        /// nodes already have a Source, so adding them here keeps their link to the full list and
        /// grandchildren stay reachable. Each call is a linear scan of Source.
        /// </summary>
        public IHierarchicalEnumerable GetChildren()
        {
            DocumentLibraryNodeCollection dicollection = new DocumentLibraryNodeCollection();
            
            foreach (var item in Source)
            {
                if (item.ParentUrl == Url)
                {
                    dicollection.Add(item);
                }
            }

            return dicollection;
        }

        /// <summary>
        /// Returns the first Source node whose Url equals ParentUrl, or null when no node matches,
        /// as for a top-level node.
        /// </summary>
        public IHierarchyData GetParent()
        {
            foreach (var item in Source)
            {
                if (item.Url == ParentUrl)
                {
                    return item;
                }
            }

            return null;
        }

        /// <summary>
        /// Uses the same test as GetChildren but stops at the first match.
        /// </summary>
        public bool HasChildren
        {
            get
            {
                foreach (var item in Source)
                {
                    if (item.ParentUrl == Url)
                    {
                        return true;
                    }
                }

                return false;
            }
        }

        /// <summary>
        /// Item, Path and Type map the node itself, its Url and its ContentType onto the hierarchy
        /// interface.
        /// </summary>
        public object Item
        {
            get 
            {
                return this;
            }
        }

        public string Path
        {
            get 
            {
                return Url;
            }
        }

        public string Type
        {
            get 
            {
                return ContentType;
            }
        }

        public override string ToString()
        {
            return Name;
        }
    }
}
