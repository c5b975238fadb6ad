using System;
using System.Collections.Generic;
using System.Linq.Expressions;
using GarbeNix.Common.Serialization;

namespace GarbeNix.Common.Parameterization
{
    /// <summary>A set of parameters read from one parameter set file.</summary>
    public interface IParameterSet : IXElementSerializable
    {
        /// <summary>The id of the object the set applies to; none or empty for a set that applies to all.</summary>
        Guid? UniqueId { get; }

        IEnumerable<IParameter> Parameters { get; }

        T GetTypedParameter<T>(Expression<Func<T>> property, T defaultValue);

        void MergeFrom(IParameterSet other, bool overwrite);
    }
}
