using System;
using System.Collections.Generic;
using System.Linq.Expressions;

namespace GarbeNix.Common.Parameterization
{
    /// <summary>Supplies parameter values that override settings of an object.</summary>
    public interface IParameterizationProvider
    {
        IEnumerable<IParameter> Parameters { get; }

        T GetTypedParameter<T>(Expression<Func<T>> property);

        T GetTypedParameter<T>(Expression<Func<T>> property, T defaultValue);
    }
}
