/*
 * Wraps a System.Type and exposes it read-only; ToString returns the type's short Name rather than
 * its full name, so System.Int64 displays as Int64.
 */
using System;
using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.LegiTest.Core.Actions
{
    public class ExecuteQueryScalarActionType
    {
        private readonly Type _type;

        public ExecuteQueryScalarActionType(Type type)
        {
            _type = type;
        }

        [SuppressMessage("Microsoft.Naming", "CA1721:PropertyNamesShouldNotMatchGetMethods", Justification = "Is clear here.")]
        public Type Type => _type;

        public override string ToString()
        {
            return Type.Name;
        }
    }
}
