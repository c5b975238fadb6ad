/*
 * Captures a runtime PrecedenceConstraint at construction: the GUIDs of the executables on either
 * side, its logical-and flag, its evaluation operation as an int, and its value reduced to
 * Success, Failure or Completion. Rendering goes to the renderer's precedence-constraint method,
 * and layout is applied later by the package parser.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using GarbeNix.Common.Enums;
using Microsoft.SqlServer.Dts.Runtime;

namespace SSIS2008Provider.Parser
{
    public class SsisPrecedenceConstraint : SsisPath
    {
        public SsisPrecedenceConstraint(IList<SsisItem> owningList, PrecedenceConstraint constraint)
            : base(owningList, constraint)
        {
            // The base constructors run before this check and already receive the constraint.
            if (constraint == null)
                throw new ArgumentNullException("constraint");

            DestinationId = GetId(constraint.ConstrainedExecutable);

            SourceId = GetId(constraint.PrecedenceExecutable);

            IsAnd = constraint.LogicalAnd;

            // The enum's numeric value is stored, not the enum itself.
            OperationType = (int)constraint.EvalOp;
            ValueType = GetConstraintValueType(constraint);
        }

        public Guid SourceId { get; private set; }
        public Guid DestinationId { get; private set; }
        public bool IsAnd { get; private set; }
        public Int32 OperationType { get; private set; }

        public SsisPrecedenceConstraintValueType ValueType { get; private set; }

        private static SsisPrecedenceConstraintValueType GetConstraintValueType(PrecedenceConstraint constraint)
        {
            switch (constraint.Value)
            {
                case DTSExecResult.Success:
                    {
                        return SsisPrecedenceConstraintValueType.Success;
                    }
                case DTSExecResult.Failure:
                    {
                        return SsisPrecedenceConstraintValueType.Failure;
                    }
                // Any result other than Success or Failure, including Completion, maps to
                // Completion.
                default:
                    {
                        return SsisPrecedenceConstraintValueType.Completion;
                    }
            }
        }

        /// <summary>
        /// Returns Guid.Empty when the executable is not an IDTSName or its ID is not a GUID, so a
        /// side with no usable id still yields a value.
        /// </summary>
        private static Guid GetId(Executable executable)
        {
            IDTSName iDTSName = executable as IDTSName;
            Guid result;
            return iDTSName != null && Guid.TryParse(iDTSName.ID, out result) ? result : Guid.Empty;
        }
        
        public override void Accept(IPackageRenderer packageRenderer, Graphics graphics)
        {
            if (packageRenderer == null)
                throw new ArgumentNullException("packageRenderer");

            packageRenderer.RenderPrecedenceConstraint(graphics, this);
        }
    }
}
