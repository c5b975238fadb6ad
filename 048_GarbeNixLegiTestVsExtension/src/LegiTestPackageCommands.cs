namespace GarbeNix.LegiTest.VsExtension
{
    /// <summary>
    /// All commands available directly off of the LegiTest package.
    /// </summary>
    internal static class LegiTestPackageCommands
    {
        #region global menu commands

        /// <summary>
        /// Id for the Run All Tests command on the LegiTest menu.
        /// </summary>
        public const int RunAllTests = 4098;

        /// <summary>
        /// Id for the Show Toolbox command.
        /// </summary>
        public const int ShowToolbox = 0x0101;

        /// <summary>
        /// Id for the Show Element Editor command.
        /// </summary>
        public const int ShowElementEditor = 4102;

        /// <summary>
        /// Id for the Show Toolbox menu command.
        /// </summary>
        public const int ShowToolboxMenu = 4103;

        /// <summary>
        /// Id for the Purchase Prompt command.
        /// </summary>
        public const int PurchaseLegiTest = 4177;

        #endregion

        #region group commands

        /// <summary>
        /// Id for the Toolbox toolbar.
        /// </summary>
        public const int ToolboxToolbar = 0x1000;

        /// <summary>
        /// Id for the Toolbox Add Item command.
        /// </summary>
        public const int ToolboxAddItem = 0x0090;

        /// <summary>
        /// Id for the Toolbox Categorize Items command.
        /// </summary>
        public const int ToolboxCategorizeItems = 0x0091;

        /// <summary>
        /// Id for the Toolbox Alphabetize Items command.
        /// </summary>
        public const int ToolboxAlphabetizeItems = 0x0092;

        /// <summary>
        /// Id for the Add LegiTest suite to solution explorer project node command.
        /// </summary>
        public const int AddLegiTestSuiteProjectNodeContextMenu = 4226;

        /// <summary>
        /// Id for the Add LegiTest suite to project menu command.
        /// </summary>
        public const int AddLegiTestSuiteProjectMenu = 4227;

        /// <summary>
        /// Id for the Publish LegiTest suite to project menu command.
        /// </summary>
        public const int PublishLegiTestProject = 4230;

        #endregion
    } // LegiTestPackageCommands
} // GarbeNix.LegiTest.VsExtension
