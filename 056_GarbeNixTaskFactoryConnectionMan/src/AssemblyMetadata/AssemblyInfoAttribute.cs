/*
 * Assembly-level marker attribute whose constructor accepts a string but stores nothing.
 */
namespace AssemblyMetadata
{
    internal class AssemblyInfoAttribute : System.Attribute
    {
        public AssemblyInfoAttribute(string str)
        {
        }
    }
}
