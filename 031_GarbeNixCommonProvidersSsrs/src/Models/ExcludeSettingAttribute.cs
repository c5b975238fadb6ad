namespace GarbeNix.Common.Attributes
{
    using System;

    /// <summary>
    /// Marks a property of a settings profile that is not one of its saved settings.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property)]
    public sealed class ExcludeSettingAttribute : Attribute
    {
    }
}
