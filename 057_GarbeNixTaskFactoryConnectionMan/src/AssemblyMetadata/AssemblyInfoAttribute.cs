/*
 * Declares an internal attribute that takes one string and keeps nothing.
 */
using System;

namespace AssemblyMetadata
{
    internal class AssemblyInfoAttribute : Attribute
    {
        public AssemblyInfoAttribute(string str)
        {}
    }
}
