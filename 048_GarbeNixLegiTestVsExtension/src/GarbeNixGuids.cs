/*
 * Exposes one command-set GUID as a constant string and as a parsed Guid.
 */
using System;

namespace GarbeNix.LegiTest.VsExtension
{
    internal static class GarbeNixGuids
    {
        public const string TopMenuCommandSetString = "02ad43f2-41d9-4f7f-b37f-25fe980674d2";
        /// <summary>
        /// Parsed once, when the type is initialized, from the string constant above.
        /// </summary>
        public static readonly Guid TopMenuCommandSet = new Guid(TopMenuCommandSetString);
    }
}
