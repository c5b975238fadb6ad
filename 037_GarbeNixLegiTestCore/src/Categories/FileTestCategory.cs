/*
 * Singleton test category named "File"; the private constructor leaves the static Instance as the
 * only built object, though its setter can replace it.
 */
namespace GarbeNix.LegiTest.Core.Categories
{
    public sealed class FileTestCategory : TestCategory
    {
        private FileTestCategory() : base("File") { }

        private static FileTestCategory instance = new FileTestCategory();

        public static FileTestCategory Instance
        {
            get { return instance; }
            set { instance = value; }
        }
    }
}
