/*
 * Specializes DirectoryCopyMoveAction for moving a directory. The constructor passes the move
 * action's type id and the option group text to the base class, then sets the display name, the
 * directory category and the icon. The OperationType override supplies the Move mode, and
 * everything else is inherited.
 */
namespace GarbeNix.LegiTest.Core.Actions
{
    using System;

    /// <summary>
    /// Test step action to move a directory to another location.
    /// </summary>
    public class DirectoryMoveAction : DirectoryCopyMoveAction
    {
        /// <summary>
        /// The unique action type id.
        /// </summary>
        public static readonly Guid UniqueActionTypeId = new Guid("5BDDFAAC-7C1B-48EF-B2F4-F699089CBBE5");

        /// <summary>
        /// Assigned to Name in the constructor.
        /// </summary>
        internal const string MoveActionName = "Directory Move";

        /// <summary>
        /// Initializes a new instance of the <see cref="DirectoryMoveAction"/> class.
        /// </summary>
        public DirectoryMoveAction()
            : base(UniqueActionTypeId, "Directory move", "Move a directory from one location to another")
        {
            this.Name = MoveActionName;
            // Fully qualified because this file has no using directive for the categories
            // namespace; it uses the same shared category instance as the other directory actions.
            this.TestCategory = GarbeNix.LegiTest.Core.Categories.DirectoryTestCategory.Instance;
            this.IconGeometry = "M8.7580003,4.3959999 L9.1040004,5.8490002 11.56,5.2180002 10.36,10.876 10.13,12.008 2.4820004,14 0,6.582 0.35700035,6.4929998 C0.87800026,6.7489998 1.4340005,6.8170002 1.8760004,6.8170002 L3.0540004,6.8170002 1.2500005,7.2679999 3.1140003,12.835 9.3000004,11.223 9.4120004,10.677 10.292001,6.543 5.4480004,7.786 5.0380003,8.484 3.9800005,8.7549999 3.4580007,11.187 3.3200006,11.844 2.5980005,7.5439999 8.1740004,6.1120002 8.0440004,5.5709999 4.4860005,6.4589999 4.4860005,5.4620001 z M13.888,1.036 L13.198,4.362 13.103001,4.829 12.395,5.0139999 12.576,4.158 9.6750004,4.9030001 9.3280004,3.4560001 8.3360005,3.704 8.4980004,2.9280001 9.4000003,2.696 9.7510004,2.099 z M12.025,0 L12.134001,0.46200007 7.3720005,1.6859999 7.7370005,3.8540001 7.0800003,4.0180001 6.5270003,2.365 7.4950004,1.395 7.2840003,1.1840001 z M2.7920003,0 L4.3320003,0 5.7280004,1.3960001 4.3320003,2.7930001 2.7920003,2.7930001 3.7180004,1.868 1.8760004,1.868 C1.2800002,1.868 0.95000029,2.566 0.95000029,3.2450001 0.95000029,3.925 1.2960005,4.622 1.8760004,4.622 L3.2370005,4.622 3.2370005,5.5680001 1.8760004,5.5680001 C0.11800003,5.5680001 0.0050001144,4.1240001 0.0050001144,3.211 0.0050001144,2.299 0.11800003,0.92300002 1.8760004,0.92300008 L3.7180004,0.92300008 z";
        }

        /// <summary>
        /// Gets the type of the operation.
        /// </summary>
        protected override CopyMoveMode OperationType
        {
            // Returns a constant, so every instance reports Move whatever its configuration.
            get { return CopyMoveMode.Move; }
        }
    }
}
