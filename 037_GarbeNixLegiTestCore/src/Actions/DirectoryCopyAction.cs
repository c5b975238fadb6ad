/*
 * Defines the copy variant of the shared directory copy/move action. It passes its type id plus a
 * display title and description to the DirectoryCopyMoveAction base, sets its name and icon, and
 * selects CopyMoveMode.Copy through the OperationType override.
 */
using System;
using GarbeNix.Common.Options;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Options;

namespace GarbeNix.LegiTest.Core.Actions
{
    /// <summary>
    /// A directory copy operation.
    /// </summary>
    public class DirectoryCopyAction : DirectoryCopyMoveAction
    {
        #region Fields

        /// <summary>
        /// Used as the instance's Name. Note that it is a different string ("Directory Copy") from
        /// the title "Directory copy" passed to the base constructor.
        /// </summary>
        internal const string DefaultActionName = "Directory Copy";

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="DirectoryCopyAction"/> class.
        /// </summary>
        public DirectoryCopyAction()
            : base(UniqueActionTypeId, "Directory copy", "Copy a directory from one location to another")
        {
            // Name is assigned after the base constructor has run, so this value is set after
            // anything the base constructor stores from its own arguments.
            Name = DefaultActionName;
            IconGeometry = "M11.682,5.8679998 L10.55,11.211 10.404,11.917 2.4080005,14 0,6.8050001 0.69200039,6.6320002 C1.1060004,6.7739999 1.5240002,6.8170002 1.8720002,6.8170002 L3.0840001,6.8170002 1.7420001,7.1629999 2.6760001,12.719 2.8520002,11.869 3.5280004,8.7289999 4.8960004,8.378 5.4240003,7.4760001 z M8.7790002,4.6140001 L8.9450003,5.3110001 4.4820004,6.4579999 4.4820004,5.6860001 z M13.879,1.036 L13.188,4.3599999 13.093,4.8269999 12.915,4.8729999 12.994,4.4990001 9.9650003,5.2770002 9.5170004,3.3989999 8.3310003,3.6960001 8.4910002,2.926 9.3940003,2.6950001 9.7430003,2.0980003 z M12.017,0 L12.126,0.46099997 7.3670003,1.6840001 7.7300003,3.8440001 7.0730003,4.0090001 6.5220003,2.364 7.4900002,1.395 7.2780004,1.183 z M2.7870002,0 L4.3270001,0 5.7230003,1.3960001 4.3270001,2.7930001 2.7870002,2.7930001 3.7130003,1.868 1.8710003,1.868 C1.2750001,1.868 0.94500017,2.566 0.94500017,3.2450001 0.94500017,3.925 1.2910004,4.622 1.8710003,4.622 L3.2320004,4.622 3.2320004,5.5680001 1.8710003,5.5680001 C0.11299992,5.5680001 0,4.1240001 0,3.211 0,2.299 0.11299992,0.92300002 1.8710003,0.92300008 L3.7130003,0.92300008 z";
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets the type of the operation.
        /// </summary>
        protected override CopyMoveMode OperationType
        {
            get
            {
                // Returns a fixed value, so every instance of this class reports Copy regardless
                // of its other settings.
                return CopyMoveMode.Copy;
            }
        }

        #endregion

        #region Constants

        /// <summary>
        /// Represents the unique identifier of this action type.
        /// </summary>
        public static readonly Guid UniqueActionTypeId = new Guid("07C02989-F424-4098-A950-EEF308D0BCF6");

        #endregion
    }
}
