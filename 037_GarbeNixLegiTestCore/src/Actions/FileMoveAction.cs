/*
 * Defines the file move test step as a FileCopyMoveAction whose only own behaviour is to report
 * Move as its operation type. The constructor sets the name, category and icon, and passes the
 * option title and description to the base class, which does the rest of the work.
 */
namespace GarbeNix.LegiTest.Core.Actions
{
    using GarbeNix.LegiTest.Core.Categories;

    public class FileMoveAction : FileCopyMoveAction
    {
        #region Constants and Fields

        internal const string FileMoveActionName = "File Move";

        public static readonly System.Guid UniqueActionTypeId = new System.Guid("B21F0DEE-3C6D-40D4-A383-E87907C83AD7");

        #endregion

        #region Constructors and Destructors

        public FileMoveAction()
            : base(UniqueActionTypeId, "File move", "Move a file from one location to another")
        {
            Name = FileMoveActionName;
            TestCategory = FileTestCategory.Instance;
            IconGeometry = "M1.0079999,7.214 L1.0079999,12.993 6.0100002,12.993 6.0100002,9.608 3.6140001,9.608 3.6140001,7.214 z M0,6.237 C0.62199998,6.704 1.369,6.817 1.9319999,6.8169999 L4.5430002,6.8169999 4.5430002,6.7150002 7.0180001,9.191 7.0180001,14 0,14 z M9.757,1.2620001 L9.757,4.2699999 12.765,4.2699999 z M6.1570001,0.00099992752 L10.267,0.00099992752 14,3.7360001 14,9.75 8.0159998,9.75 8.0159998,8.7779999 5.2220001,5.984 5.2220001,3.7279999 7.5510001,1.3959999 z M2.848,0 L4.388,0 5.7839999,1.3959999 4.388,2.793 2.848,2.793 3.7739999,1.868 1.9319999,1.868 C1.336,1.868 1.006,2.566 1.0059999,3.2449999 1.006,3.925 1.352,4.622 1.9319999,4.622 L3.293,4.622 3.293,5.568 1.9319999,5.568 C0.17399999,5.568 0.061000001,4.1240001 0.061000019,3.211 0.061000001,2.299 0.17399999,0.92299986 1.9319999,0.92299986 L3.7739999,0.92299986 z";
        }

        #endregion

        #region Properties

        /// <summary>
        /// This override is the only member the class changes, so the base class's handling of
        /// CopyMoveMode.Move decides what the step does at run time.
        /// </summary>
        protected override CopyMoveMode OperationType
        {
            get
            {
                return CopyMoveMode.Move;
            }
        }

        #endregion
    }
}
