using System.Collections.Generic;

namespace GarbeNix.LegiTest.VsExtension
{
    /// <summary>
    /// Values shared by the project helpers.
    /// </summary>
    internal static class Constants
    {
        /// <summary>
        /// Pairs of parent and child file endings: a generated "X.Generated.cs" is nested under
        /// "X.cs" when both are added to the project (see ProjectGenerationTarget).
        /// </summary>
        public static readonly ICollection<KeyValuePair<string, string>> GroupableFileExtensions = new[]
        {
            new KeyValuePair<string, string>(".cs", ".Generated.cs"),
            new KeyValuePair<string, string>(".vb", ".Generated.vb")
        };
    }
}
