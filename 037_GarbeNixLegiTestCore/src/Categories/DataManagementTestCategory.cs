/*
 * Singleton test category named "Data Management"; only the static Instance is constructed here,
 * since the constructor is private, and its public setter may swap it.
 */
namespace GarbeNix.LegiTest.Core.Categories
{
    public sealed class DataManagementTestCategory : TestCategory
    {
        private DataManagementTestCategory() : base("Data Management") { }

        private static DataManagementTestCategory instance = new DataManagementTestCategory();

        public static DataManagementTestCategory Instance
        {
            get { return instance; }
            set { instance = value; }
        }
    }
}
