/*
 * Singleton test category named "Miscellaneous"; only the static Instance is constructed here,
 * since the constructor is private, and its public setter may swap it.
 */
namespace GarbeNix.LegiTest.Core.Categories
{
    public sealed class MiscellaneousTestCategory : TestCategory
    {
        private MiscellaneousTestCategory() : base("Miscellaneous") { }

        private static MiscellaneousTestCategory instance = new MiscellaneousTestCategory();

        public static MiscellaneousTestCategory Instance
        {
            get { return instance; }
            set { instance = value; }
        }
    }
}
