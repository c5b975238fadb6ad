/*
 * A typed option that adds a current value, a dirty value and a default value of type T to
 * IOption.
 */
using System.Diagnostics.CodeAnalysis;
using System.Security;
using GarbeNix.Common.Serialization;

namespace GarbeNix.Common.Options
{
    public interface IOption<T> : IOption
    {
        T Value { get; set; }
        T DirtyValue { get; }
        T DefaultValue { get; }
    }
}
