namespace Garvibex.SchemaEngine
{
    /// <summary>
    /// Marks a class that code coverage leaves out, with the reason.
    /// </summary>
    [System.AttributeUsage(System.AttributeTargets.Class | System.AttributeTargets.Struct | System.AttributeTargets.Method | System.AttributeTargets.Property, AllowMultiple = false)]
    public sealed class CodeCoverageExclusionCommentAttribute : System.Attribute
    {
        public CodeCoverageExclusionCommentAttribute(string comment)
        {
            Comment = comment;
        }

        public string Comment { get; private set; }
    }
}
