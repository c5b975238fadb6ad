/*
 * Singleton test category named "SSIS"; the private constructor leaves the static Instance as the
 * only built object, though its setter can replace it.
 */
namespace GarbeNix.LegiTest.Core.Categories
{
    public sealed class SsisTestCategory : TestCategory
    {
        private SsisTestCategory() : base("SSIS") { }

        private static SsisTestCategory instance = new SsisTestCategory();

        public static SsisTestCategory Instance
        {
            get { return instance; }
            set { instance = value; }
        }
    }
}
