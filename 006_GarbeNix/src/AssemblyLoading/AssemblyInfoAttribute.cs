namespace AssemblyLoading
{
    using System;

    /// <summary>
    /// The constructor discards its argument, so the attribute carries nothing but its presence.
    /// </summary>
    internal class AssemblyInfoAttribute : Attribute
    {
        public AssemblyInfoAttribute(string str)
        {
        }
    }
}
