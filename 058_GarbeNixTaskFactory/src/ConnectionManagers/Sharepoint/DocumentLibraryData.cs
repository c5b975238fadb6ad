/*
 * Turns flat rows of document library fields, keyed by resource names, into DocumentLibraryNode
 * objects, and holds the resulting collection. CreateDocumentLibraryNode derives the name, parent
 * path, relative path and depth from the server URL. Documents can be assigned only from within
 * the assembly or from subclasses. A small event-args type carries an action string alongside it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

namespace GarbeNix.TaskFactory.ConnectionManagers.Sharepoint
{
    public class DocumentActionEventArgs : EventArgs
    {
        public DocumentActionEventArgs(string action)
        {
            this.Action = action;
        }

        private string _action;

        public string Action
        {
            get { return _action; }
            set { _action = value; }
        }

    }

    public class DocumentLibraryData
    {
        private DocumentLibraryNodeCollection _documents;

        public DocumentLibraryData()
		{

		}

        public DocumentLibraryNodeCollection Documents
        {
            get { return _documents; }
            protected internal set { _documents = value; }
        }

        /// <summary>
        /// Every key read here must be present, or the dictionary indexer throws
        /// KeyNotFoundException. The id, guid and both dates are parsed from text, so malformed
        /// values throw too. Example: "/sites/Docs/a.txt" splits on '/' into "", "sites", "Docs"
        /// and "a.txt", which gives Name "a.txt".
        /// </summary>
        protected internal static DocumentLibraryNode CreateDocumentLibraryNode(Dictionary<string, string> row)
        {
            string[] uriFolders = row[Properties.Resources.ddl_ServerUrl].Split('/');

            DocumentLibraryNode documentLibraryNode = new DocumentLibraryNode()
            {
                Id = Convert.ToInt32(row[Properties.Resources.ddl_Id])
            };

            documentLibraryNode.Guid = new Guid(row[Properties.Resources.ddl_Guid]);
            documentLibraryNode.Name = uriFolders.Last();
            documentLibraryNode.Url = row[Properties.Resources.ddl_ServerUrl];
            // Rejoins every segment but the last with the Path_Slash resource. For the example,
            // that is the first three segments, starting with the empty one.
            documentLibraryNode.ParentUrl = string.Join(Properties.Resources.Path_Slash, uriFolders, 0, uriFolders.Length - 1);
            documentLibraryNode.ContentType = row[Properties.Resources.ddl_ContentType];
            documentLibraryNode.FileType = Convert.IsDBNull(row[Properties.Resources.ddl_File_x0020_Type]) ? null : row[Properties.Resources.ddl_File_x0020_Type];
            documentLibraryNode.FileSize = Convert.IsDBNull(row[Properties.Resources.ddl_File_x0020_Size]) ? 0 : Convert.ToInt32(row[Properties.Resources.ddl_File_x0020_Size]);
            documentLibraryNode.Created = Convert.ToDateTime(row[Properties.Resources.ddl_Created]);
            documentLibraryNode.CreatedBy = Convert.IsDBNull(row[Properties.Resources.ddl_Author]) ? null : row[Properties.Resources.ddl_Author];
            documentLibraryNode.Modified = Convert.ToDateTime(row[Properties.Resources.ddl_Modified]);
            documentLibraryNode.ModifiedBy = Convert.IsDBNull(row[Properties.Resources.ddl_Editor]) ? null : row[Properties.Resources.ddl_Editor];
            // A leading slash leaves an empty first segment. In that case the first two segments
            // (the empty one and "sites" in the example) are dropped, and "Docs" and "a.txt" are
            // rejoined. Without a leading slash, the whole server URL is kept.
            documentLibraryNode.ProcedureUrl = (uriFolders[0] == "" ? string.Join(Properties.Resources.Path_Slash, uriFolders, 2, uriFolders.Length - 2) : row[Properties.Resources.ddl_ServerUrl]);
            // With a leading slash the level is Length - 3, so the example's four segments give 1;
            // without one it is Length - 1.
            documentLibraryNode.Level = (uriFolders[0] == "" ? uriFolders.Length - 3 : uriFolders.Length - 1);
       
            return documentLibraryNode;
        }
    }
}
