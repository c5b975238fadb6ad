using System;

namespace AssemblyMetadata
{
    /// <summary>
    /// Attribute that takes a descriptive string for the assembly; the value is not stored.
    /// </summary>
    internal class AssemblyInfoAttribute : Attribute
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="AssemblyInfoAttribute"/> class.
        /// </summary>
        /// <param name="str">The parameter that is passed in.</param>
        public AssemblyInfoAttribute(string str)
        {
        }
    }
}
