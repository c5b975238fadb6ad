/*
 * Adapts an SSIS PrecedenceConstraint into a drawable path. The constructor copies the ids of the
 * two executables it links, the AND/OR flag, the evaluation operation and a simplified outcome
 * into read-only properties. Accept routes the item to the renderer's precedence-constraint method
 * instead of the generic item method. Ids that cannot be read as GUIDs become Guid.Empty.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.Common.Enums;

namespace GarbeNix.Common.Providers.Ssis2012.Parser
{
    public class SsisPrecedenceConstraint : SsisPath
    {
        #region Constructors

        public SsisPrecedenceConstraint(IList<SsisItem> owningList, PrecedenceConstraint constraint)
            : base(owningList, constraint)
        {
            // Base constructors run first, so this check only guards the reads below.
            if (constraint == null)
            {
                throw new ArgumentNullException("constraint");
            }

            // ConstrainedExecutable is the executable that waits, so it is the destination;
            // PrecedenceExecutable runs first and is the source.
            DestinationId = GetId(constraint.ConstrainedExecutable);
            SourceId = GetId(constraint.PrecedenceExecutable);
            IsAnd = constraint.LogicalAnd;
            // Stores the raw numeric value of the DTSPrecedenceEvalOp enum rather than mapping it.
            OperationType = (int)constraint.EvalOp;
            ValueType = GetConstraintValueType(constraint);
        }

        #endregion

        #region Properties

        public Guid SourceId { get; private set; }

        public Guid DestinationId { get; private set; }

        public bool IsAnd { get; private set; }

        public int OperationType { get; private set; }

        public SsisPrecedenceConstraintValueType ValueType { get; private set; }

        #endregion

        #region Methods

        #region Public Methods

        public override void Accept(IPackageRenderer packageRenderer, Graphics graphics)
        {
            if (packageRenderer == null)
            {
                throw new ArgumentNullException("packageRenderer");
            }

            packageRenderer.RenderPrecedenceConstraint(graphics, this);
        }

        #endregion

        #region Non Public Methods

        /// <summary>
        /// Only Success and Failure map directly; Completion and any other DTSExecResult value,
        /// such as Canceled, become Completion.
        /// </summary>
        private static SsisPrecedenceConstraintValueType GetConstraintValueType(PrecedenceConstraint constraint)
        {
            switch (constraint.Value)
            {
                case DTSExecResult.Success:
                    return SsisPrecedenceConstraintValueType.Success;

                case DTSExecResult.Failure:
                    return SsisPrecedenceConstraintValueType.Failure;

                default:
                    return SsisPrecedenceConstraintValueType.Completion;
            }
        }

        /// <summary>
        /// Executables that do not implement IDTSName, or whose ID is not a GUID, all yield
        /// Guid.Empty, so several constraints can share that value.
        /// </summary>
        private static Guid GetId(Executable executable)
        {
            var named = executable as IDTSName;
            if (named != null)
            {
                Guid id;
                return Guid.TryParse(named.ID, out id) ? id : Guid.Empty;
            }

            return Guid.Empty;
        }

        #endregion

        #endregion
    }
}
