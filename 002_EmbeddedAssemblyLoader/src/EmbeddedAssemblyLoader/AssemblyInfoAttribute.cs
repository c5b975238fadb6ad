namespace EmbeddedAssemblyLoader
{
    using System;
    /// <summary>
    /// The constructor ignores its argument; applying the attribute stores nothing.
    /// </summary>
    internal class AssemblyInfoAttribute:Attribute
    {
        public AssemblyInfoAttribute(string str)
        {
        }
    }
}
