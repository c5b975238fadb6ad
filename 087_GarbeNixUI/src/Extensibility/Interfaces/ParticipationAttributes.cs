using System;

namespace GarbeNix.UI.Extensibility.Interfaces
{
    /// <summary>
    /// Marks a feature member that every feature must supply.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Method, AllowMultiple = false)]
    public sealed class ParticipationRequiredAttribute : Attribute
    {
    }

    /// <summary>
    /// Marks a feature member that a feature may leave at its default.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Method, AllowMultiple = false)]
    public sealed class ParticipationOptionalAttribute : Attribute
    {
    }
}
