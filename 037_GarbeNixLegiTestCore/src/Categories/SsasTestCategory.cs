/*
 * Singleton test category named "SSAS"; the private constructor leaves the static Instance as the
 * only built object, though its setter can replace it.
 */
namespace GarbeNix.LegiTest.Core.Categories
{
    public sealed class SsasTestCategory : TestCategory
    {
        private SsasTestCategory() : base("SSAS") { }

        private static SsasTestCategory instance = new SsasTestCategory();

        public static SsasTestCategory Instance
        {
            get { return instance; }
            set { instance = value; }
        }
    }
}
