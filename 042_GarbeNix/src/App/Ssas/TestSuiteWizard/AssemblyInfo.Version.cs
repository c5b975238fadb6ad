#pragma warning disable 436

namespace App.Ssas.TestSuiteWizard
{
    /// <summary>
    /// Class detected by project automation to insert version information when building test packages on the build server.
    /// </summary>
    class AssemblyInfoAttribute : System.Attribute
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="AssemblyInfoAttribute"/> class.
        /// </summary>
        /// <param name="str">The string.</param>
        public AssemblyInfoAttribute(string str) { }
    }
}
