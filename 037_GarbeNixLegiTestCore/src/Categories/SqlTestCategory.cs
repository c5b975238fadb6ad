/*
 * Singleton test category named "SQL Server"; the private constructor leaves the static Instance
 * as the only built object, though its setter can replace it.
 */
namespace GarbeNix.LegiTest.Core.Categories
{
    public sealed class SqlTestCategory : TestCategory
    {
        private SqlTestCategory() : base("SQL Server") { }

        private static SqlTestCategory instance = new SqlTestCategory();

        public static SqlTestCategory Instance
        {
            get { return instance; }
            set { instance = value; }
        }
    }
}
