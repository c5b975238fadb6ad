/*
 * Classifies a designer area name as an action, assertion or asset area by exact, case-sensitive
 * string equality, so a null or differently cased name matches none of the three.
 */
namespace GarbeNix.LegiTest.VsExtension.Helper
{
    internal static class AreaHelper
    {
        #region Actions
        /// <summary>
        /// True for any of the seven step, initialization and teardown area names listed below.
        /// </summary>
        public static bool IsActionArea(string areaName)
        {
            return areaName == "Steps" ||
                areaName == "TestInitialization" ||
                areaName == "TestTeardown" ||
                areaName == "GroupLevelTestInitialization" ||
                areaName == "GroupLevelTestTeardown" ||
                areaName == "GroupInitialization" ||
                areaName == "GroupTeardown";
        }
        #endregion

        #region Assertions
        public static bool IsAssertionArea(string areaName)
        {
            return areaName == "Assertions";
        }
        #endregion

        #region Assets
        public static bool IsAssetArea(string areaName)
        {
            return areaName == "Assets";
        }
        #endregion
    }
}
