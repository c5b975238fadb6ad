namespace AssemblyMetadata
{
    using System;

    /// <summary>
    /// The AssemblyInfo attribute to be attached to an assembly
    /// </summary>
    internal class AssemblyInfoAttribute : Attribute
    {
        /// <summary>
        /// Standard initialisation.
        /// </summary>
        /// <param name="str">The information</param>
        public AssemblyInfoAttribute(string str)
        {
        }
    }
}
