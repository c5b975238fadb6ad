using System;
using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.DataGeneration.Properties
{
    /// <summary>
    /// Specify how symbol (class, enumeration, ...) is used.
    /// </summary>
    /// <remarks>
    /// Usually you specify when declaring a symbol using <see cref="T:JetBrains.Annotations.UsedImplicitlyAttribute"/> or <see cref="T:JetBrains.Annotations.MeansImplicitUseAttribute"/>.<para/>
    /// You may specify the attributes when declaring a new symbol: type, field or method -- and use this type when specifying the attributes.
    /// It's identical to give this type to both <see cref="T:JetBrains.Annotations.UsedImplicitlyAttribute"/> and <see cref="T:JetBrains.Annotations.MeansImplicitUseAttribute"/>.
    /// </remarks>
    [SuppressMessage("Microsoft.Naming", "CA1726:UsePreferredTerms", MessageId = "Flags", Justification = "JetBrains code.")]
    [Flags]
    public enum ImplicitUseKindFlags
    {
        /// <summary>Default value.</summary>
        Default = Access | Assign | InstantiatedWithFixedConstructorSignature,
        /// <summary>Method (including property getter and constructor) is used.</summary>
        /// <remarks>Type is accessed (directly or through its member).</remarks>
        Access = 1,
        /// <summary>Property setter is used (for an auto-property).</summary>
        /// <remarks>Type is assigned (directly or through its member).</remarks>
        Assign = 2,
        /// <summary>Constructor is used (with <c>no</c> parameters for type, or fixed-signature one for the method).</summary>
        InstantiatedWithFixedConstructorSignature = 4,
        /// <summary>Constructor is used (with <c>arbitrary parameters</c> for type).</summary>
        InstantiatedNoFixedConstructorSignature = 8,
    }
}
