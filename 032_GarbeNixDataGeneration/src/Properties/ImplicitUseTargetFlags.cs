using System;
using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.DataGeneration.Properties
{
    /// <summary>
    /// Specify what is considered to be used implicitly when marked with <see cref="T:JetBrains.Annotations.MeansImplicitUseAttribute"/> or <see cref="T:JetBrains.Annotations.UsedImplicitlyAttribute"/>.
    /// </summary>
    [SuppressMessage("Microsoft.Naming", "CA1726:UsePreferredTerms", MessageId = "Flags", Justification = "JetBrains code.")]
    [Flags]
    public enum ImplicitUseTargetFlags
    {
        /// <summary>Default value</summary>
        Default = Itself,

        /// <summary>Members of the type marked with the attribute are considered used.</summary>
        Members = 2,

        /// <summary>Entity marked by the attribute.</summary>
        Itself = 1,

        /// <summary>Entity marked by the attribute and all it's members.</summary>
        WithMembers = Itself | Members
    }
}
