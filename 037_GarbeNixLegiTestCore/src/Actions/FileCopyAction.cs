/*
 * Configures the copy variant of the shared FileCopyMoveAction base. The constructor passes a
 * fixed type id and fixed descriptive texts to the base, then sets the name, the file test
 * category and the icon. The OperationType override selects CopyMoveMode.Copy.
 */
using System;
using System.ComponentModel.Composition;
using System.Linq;
using GarbeNix.LegiTest.Core.Categories;

namespace GarbeNix.LegiTest.Core.Actions
{
    public class FileCopyAction : FileCopyMoveAction
    {
        internal const String ActionName = "File Copy";

        /// <summary>
        /// Fixed identifier handed to the base constructor, so every FileCopyAction instance
        /// carries the same type id.
        /// </summary>
        public static readonly Guid UniqueActionTypeId = new Guid("B077C417-921A-444C-9134-353D5B7DF86C");

        public FileCopyAction()
            : base(UniqueActionTypeId, "File copy",
                   "Copy a file from one location to another")
        {
            Name = ActionName;
            TestCategory = FileTestCategory.Instance;
            IconGeometry = "M3.615,7.2130001 L3.615,9.608 6.0110002,9.608 z M0,6.237 C0.62300003,6.704 1.369,6.817 1.9330001,6.8169999 L4.5430002,6.8169999 4.5430002,6.7150002 7.0190001,9.191 7.0190001,14 0,14 z M9.757,1.2620001 L9.757,4.2699999 12.765,4.2699999 z M6.1570001,0.00099992752 L10.267,0.00099992752 14,3.7360001 14,9.75 8.0159998,9.75 8.0159998,8.7779999 5.2220001,5.984 5.2220001,3.7279999 7.5510001,1.3959999 z M2.848,0 L4.388,0 5.7839999,1.3959999 4.388,2.793 2.848,2.793 3.7739999,1.868 1.9319999,1.868 C1.336,1.868 1.006,2.566 1.0059999,3.2449999 1.006,3.925 1.352,4.622 1.9319999,4.622 L3.293,4.622 3.293,5.568 1.9319999,5.568 C0.17399999,5.568 0.061000001,4.1240001 0.061000019,3.211 0.061000001,2.299 0.17399999,0.92299986 1.9319999,0.92299986 L3.7739999,0.92299986 z";
        }

        /// <summary>
        /// Always returns Copy, independent of any option values or instance state.
        /// </summary>
        protected override CopyMoveMode OperationType
        {
            get { return CopyMoveMode.Copy; }
        }
    }
}
