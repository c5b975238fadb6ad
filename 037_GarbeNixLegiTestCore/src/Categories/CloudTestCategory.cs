/*
 * Singleton test category named "Cloud"; the private constructor leaves the static Instance as the
 * only built object, though its setter can replace it.
 */
namespace GarbeNix.LegiTest.Core.Categories
{
    public sealed class CloudTestCategory : TestCategory
    {
        private CloudTestCategory() : base("Cloud") { }

        private static CloudTestCategory instance = new CloudTestCategory();

        public static CloudTestCategory Instance
        {
            get { return instance; }
            set { instance = value; }
        }
    }
}
