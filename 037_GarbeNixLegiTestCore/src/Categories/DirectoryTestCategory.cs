/*
 * Singleton test category named "Directory"; the private constructor means only the static
 * Instance is created, and the public setter can replace that reference.
 */
namespace GarbeNix.LegiTest.Core.Categories
{
    public sealed class DirectoryTestCategory : TestCategory
    {
        private DirectoryTestCategory() : base("Directory") { }

        private static DirectoryTestCategory instance = new DirectoryTestCategory();

        public static DirectoryTestCategory Instance
        {
            get { return instance; }
            set { instance = value; }
        }
    }
}
