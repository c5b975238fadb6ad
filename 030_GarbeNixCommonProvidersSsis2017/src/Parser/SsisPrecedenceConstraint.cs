namespace GarbeNix.Common.Providers.Ssis2017.Parser
{
    using System;
    using System.Collections.Generic;
    using System.Drawing;

    using Microsoft.SqlServer.Dts.Runtime;

    using GarbeNix.Common.Enums;

    /// <summary>
    /// Represents a precedence constraint (flow of control in SSIS) in a graphical designer package
    /// </summary>
    public class SsisPrecedenceConstraint : SsisPath
    {
        /// <summary>
        /// Initializes a new instance of the SsisPrecedenceConstraint class
        /// </summary>
        /// <param name="owningList">The items that this precedence constraint is apart of</param>
        /// <param name="constraint">The constraint that this is based on</param>
        public SsisPrecedenceConstraint(IList<SsisItem> owningList, PrecedenceConstraint constraint)
            : base(owningList, constraint)
        {
            if (constraint == null)
            {
                throw new ArgumentNullException("constraint");
            }

            // Destination is the constrained executable and source the one that must run first;
            // unresolvable ids become Guid.Empty.
            this.DestinationId = GetId(constraint.ConstrainedExecutable);
            this.SourceId = GetId(constraint.PrecedenceExecutable);
            this.IsAnd = constraint.LogicalAnd;
            // Stored as the raw integer of the DTS evaluation operation enum.
            this.OperationType = (int)constraint.EvalOp;
            this.ValueType = GetConstraintValueType(constraint);
        }
        
        /// <summary>
        /// Gets the id of the origin of this path
        /// </summary>
        public Guid SourceId { get; private set; }

        /// <summary>
        /// Gets the id of the destination of this path
        /// </summary>
        public Guid DestinationId { get; private set; }

        /// <summary>
        /// Gets a value indicating whether this constraint is AND in terms of constraint operations
        /// </summary>
        public bool IsAnd { get; private set; }

        /// <summary>
        /// Gets the operation type for the operation
        /// </summary>
        public int OperationType { get; private set; }

        /// <summary>
        /// Gets the type for the constraint
        /// </summary>
        public SsisPrecedenceConstraintValueType ValueType { get; private set; }
       
        /// <summary>
        /// Get the constraint value type for a particular constraint. A constraint value type determines what type of flow to render (success/failure/completion of an SSIS task)
        /// </summary>
        /// <param name="constraint">The constraint to look up</param>
        /// <returns>The constraint value type of the constraint</returns>
        private static SsisPrecedenceConstraintValueType GetConstraintValueType(PrecedenceConstraint constraint)
        {
            switch (constraint.Value)
            {
            // Maps SSIS execution results onto the three drawn flow kinds.
            case DTSExecResult.Failure:
                return SsisPrecedenceConstraintValueType.Failure;
            case DTSExecResult.Success:
                return SsisPrecedenceConstraintValueType.Success;
            default:
                // Any other result, including Completion and Canceled, is drawn as completion.
                return SsisPrecedenceConstraintValueType.Completion;
            }
        }

        /// <summary>
        /// Gets an id from an executable by parsing the ID of the source
        /// </summary>
        /// <param name="executable">The executable to look up</param>
        /// <returns>An ID, or an empty guid if none can be found</returns>
        private static Guid GetId(Executable executable)
        {
            // Executables without IDTSName, or with an id that is not a valid GUID, give
            // Guid.Empty, so matching by id cannot find them.
            var idName = executable as IDTSName;

            Guid guid;
            if (idName != null && Guid.TryParse(idName.ID, out guid))
            {
                return guid;
            }

            return Guid.Empty;
        }

        /// <summary>
        /// Accepts a package renderer to visit this item and render with the renderer
        /// </summary>
        /// <param name="packageRenderer">The renderer that will render this item</param>
        /// <param name="graphics">The graphics context the renderer needs for rendering</param>
        public override void Accept(IPackageRenderer packageRenderer, Graphics graphics)
        {
            if (packageRenderer == null)
            {
                throw new ArgumentNullException("packageRenderer");
            }

            packageRenderer.RenderPrecedenceConstraint(graphics, this);
        }
    }
}
