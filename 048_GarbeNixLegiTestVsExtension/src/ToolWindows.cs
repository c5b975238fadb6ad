namespace GarbeNix.LegiTest.VsExtension
{
    /// <summary>
    /// Constants to all the tool window guids used.
    /// </summary>
    internal static class ToolWindows
    {
        #region constants

        /// <summary>
        /// Id for the Element Editor Toolbox tool window.
        /// </summary>
        public const string ElementEditor = "27b45f36-bccb-4fbd-80a0-ebe72a559dfb";
        
        /// <summary>
        /// Id for the Find Usages Query tool window.
        /// </summary>
        public const string FindUsages = "cb38a0d5-6f58-4546-804a-21e420bb9949";

        /// <summary>
        /// Id for the Find Sources Query tool window.
        /// </summary>
        public const string FindSources = "4c4b9d65-7a0e-4975-94ce-befee2b96a80";
        
        /// <summary>
        /// Id for the Generate Results Output tool window.
        /// </summary>
        public const string GenerateOutput = "c041419f-53a5-497f-b454-bb42bc5ebf0e";

        /// <summary>
        /// Id for the Element Toolbox tool window.
        /// </summary>
        public const string ElementToolbox = "b18593ee-ad49-4891-bf3f-cf564778660d";

        #endregion
    } // ToolWindows
} // GarbeNix.LegiTest.VsExtension
