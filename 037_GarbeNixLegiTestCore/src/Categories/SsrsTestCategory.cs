/*
 * Singleton test category named "SSRS"; the private constructor leaves the static Instance as the
 * only built object, though its setter can replace it.
 */
namespace GarbeNix.LegiTest.Core.Categories
{
    public sealed class SsrsTestCategory : TestCategory
    {
        private SsrsTestCategory() : base("SSRS") { }

        private static SsrsTestCategory instance = new SsrsTestCategory();

        public static SsrsTestCategory Instance
        {
            get { return instance; }
            set { instance = value; }
        }
    }
}
