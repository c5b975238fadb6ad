/*
 * One property: a key, a type name and a string value, comparable for equality.
 */
using System;
using System.ComponentModel;

namespace GarbeNix.CarbonFramework
{
    [Localizable(false)]
    public interface ICarbonProperty : IEquatable<ICarbonProperty>
    {
        string PropertyKey { get; }

        string TypeName { get; }

        string Value { get; }
    }
}
