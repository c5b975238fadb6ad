namespace GarbeNix.LegiTest.VsExtension
{
    /// <summary>
    /// Id constants for the vendor's shared commands.
    /// </summary>
    internal static class GarbeNixCommands
    {
        /// <summary>
        /// Id for the Register command.
        /// </summary>
        public const int RegisterTopMenu = 0x1002;
    } // GarbeNixCommands
} // GarbeNix.LegiTest.VsExtension
